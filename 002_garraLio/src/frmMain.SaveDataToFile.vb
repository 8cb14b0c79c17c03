' Serialises the form's engine configuration and calibration tables to one binary file in a single
' BinaryWriter pass. SaveDataToFile writes a text header and version bytes first. It then writes
' the load and rpm axes and the main tables, followed by a long fixed sequence of scalar settings
' and arrays read from the shared engineData and arrayData objects, and it ends with padding
' blocks and a two-byte end marker. No field names, types or lengths are written, so the layout is
' purely positional: each value's offset depends on the declared type and array size of everything
' written before it. Errors during writing are shown to the user in a message box and are not
' passed to the caller.
Imports System.IO
Imports System.IO.Ports
Imports System.ComponentModel
Imports garraLio.frmGlobal

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " File Access "

    ''' <summary>
    ''' Writes the complete configuration to FileName, creating the file or replacing an existing
    ''' file's contents. The caller gets no return value and no exception for failures inside the
    ''' Try; it only ever sees a success or error message box.
    ''' </summary>
    Friend Sub SaveDataToFile(ByVal FileName As String)

        ' Built outside the Try, so an exception from the FileInfo constructor itself, such as for
        ' a null path, reaches the caller instead of the error message box below.
        Dim fi As New FileInfo(FileName)

        ' Covers creating the file and every write; the first exception stops all remaining writes
        ' and is reported to the user.
        Try

            ' FileInfo.Create opens the file for writing and truncates any existing content. End
            ' Using disposes the writer, which flushes buffered bytes and closes the stream before
            ' the success message is shown. Char writes use BinaryWriter's default UTF-8 encoding,
            ' and every other value is written in the little-endian size of its declared type, so
            ' the width of each field below is set by how the engineData and arrayData members are
            ' declared.
            Using bw As BinaryWriter = New BinaryWriter(fi.Create)

                ' i and j index the one- and two-dimensional arrays; x and y are reused further
                ' down as outer and inner indices for the nested structures.
                Dim i As Integer
                Dim j As Integer
                Dim x As Integer
                Dim y As Integer

                ' The header text embeds the digits 3 and 1 and then versionString, followed by a
                ' run of trailing spaces. The fixed text plus the spaces is already longer than 50
                ' characters, so the 50-character write below always has enough input whatever the
                ' length of versionString. A long versionString is simply cut off at character 50.
                Dim d As String = "Zentrix Motorworks Labs File (V" & 3 & "." & 1 & ") v" & versionString & "                           "
                ' CType to Char() produces a character array, and the Write(Char(), index, count)
                ' overload encodes exactly its first 50 characters. Under UTF-8 each ASCII
                ' character becomes one byte, so the header is 50 bytes as long as those
                ' characters are ASCII; a non-ASCII character in versionString would lengthen it
                ' and shift every later offset.
                bw.Write(CType(d, Char()), 0, 50)                                                                  'File Header
                ' A single Char written through UTF-8; code 0x1A encodes as exactly one byte,
                ' placed directly after the header text.
                bw.Write(ChrW(&H1A))                                                                               'Eof marker
                ' The CType to Byte selects the one-byte Write overload. A bare literal 3 is an
                ' Integer and would write four bytes, moving every field after it.
                bw.Write(CType(3, Byte))                                                                           'File Version
                ' Same one-byte form as the previous line; these two bytes repeat the 3 and 1
                ' embedded in the header text.
                bw.Write(CType(1, Byte))                                                                           'Edm Version
                ' The 0xAA byte closes the header section. The same value is written again after
                ' the axis padding and as the very last byte of the file, giving a reader fixed
                ' bytes to check alignment against.
                bw.Write(CType(&HAA, Byte))                                                                        'Start of data marker

                ' Scalar settings start here with no tag or length, so each one's width comes
                ' solely from how engineData declares it.
                bw.Write(engineData.loadType)                                                                      'Load Type includes tps(1) map(0)
                bw.Write(engineData.openTimeRangeType)                                                             'Open Time Range Type

                ' Axis lengths are not stored. The loop writes UBound+1 entries, so a reader must
                ' already know the array size, and resizing loadArray moves everything that
                ' follows.
                For i = 0 To UBound(arrayData.loadArray)                                                           'Load Array
                    bw.Write(arrayData.loadArray(i))
                Next i

                ' Written straight after the load axis under the same length rule, so the rpm
                ' values can only be located by knowing the load axis length.
                For i = 0 To UBound(arrayData.rpmArray)                                                            'Rpm Array
                    bw.Write(arrayData.rpmArray(i))
                Next i

                ' A Byte variable, so the padding writes below go through the one-byte overload.
                Dim b As Byte = 0
                ' 0 To 25 writes 26 zero bytes of padding after the axes.
                For i = 0 To 25
                    bw.Write(b)
                Next i
                ' Marker byte that separates the axis block from the table block.
                b = &HAA
                bw.Write(b)

                ' The file holds two complete sets of fuel, ignition and desired-lambda tables:
                ' one set here and the other in the matching block further down. This flag only
                ' decides which set comes first. With the flag True the swapped tables are written
                ' here and the raw tables later; with it False the order is reversed.
                If usingSecondaryTablesFlag Then
                    ' Row-major order: for each first-dimension index i, every second-dimension
                    ' index j is written before i advances. For example, a 2 by 3 table goes out
                    ' as (0,0),(0,1),(0,2),(1,0),(1,1),(1,2). The dimensions themselves are not
                    ' written.
                    For i = 0 To UBound(arrayData.fuelSwapped, 1)                                                  'Fuel array (Swapped)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            bw.Write(arrayData.fuelSwapped(i, j))
                        Next j
                    Next i

                    ' Follows the fuel table immediately in the same row-major order, so its start
                    ' offset depends on the fuel table's total size.
                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)                                              'Ignition Array (Swapped)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            bw.Write(arrayData.ignitionSwapped(i, j))
                        Next j
                    Next i

                    ' Third table of the set, again row-major, with its bounds taken from the
                    ' array itself.
                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)                                         'DesiredLambda Array (Swapped)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            bw.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next j
                    Next i
                Else
                    ' The same three tables taken from the raw storage of fuel, ignition and
                    ' desiredLambda. They use the same row-major layout as the swapped set, so
                    ' both positions in the file hold identically shaped blocks when the arrays
                    ' have matching dimensions.
                    For i = 0 To UBound(arrayData.fuel.raw, 1)                                                  'Fuel array
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            bw.Write(arrayData.fuel.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.ignition.raw, 1)                                             'Ignition Array
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            bw.Write(arrayData.ignition.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)                                         'DesiredLambda Array
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            bw.Write(arrayData.desiredLambda.raw(i, j))
                        Next j
                    Next i
                End If

                ' Sensor and hardware type selections follow as plain values; their order here is
                ' the only thing that identifies them in the file.
                bw.Write(engineData.systemTempType)                                                               'System Temp Type includes air(0) and water(1)
                bw.Write(engineData.systemPressureType)                                                           'System Pressure Includes Map(0) and Tps(1)
                bw.Write(engineData.numberOfTachPulsesType)                                                       'Number of tach pulses per cycle
                bw.Write(engineData.numberOfCylindersType)                                                        'Number of cylinders
                bw.Write(engineData.mapSensorType)                                                                'Map sensor type
                bw.Write(engineData.tpsSensorType)                                                                'Tps sensor type
                bw.Write(engineData.airTempSensorType)                                                            'Intake air temperature sensor type
                bw.Write(engineData.waterTempSensorType)                                                          'Cooling water temperature sensor type
                bw.Write(engineData.triggerWheelType)                                                             'Missing tooth wheel on(1) or off(0)
                bw.Write(engineData.triggerSensorType)                                                            'Inductive (0) or hall effect (1)
                bw.Write(engineData.syncPulsesType)                                                               'Sync sensor on(1) or off(0)
                bw.Write(engineData.syncSensorType)                                                               'Inductive (0) or hall effect (1)
                bw.Write(engineData.injectionType)                                                                'Injection Enable Type
                bw.Write(engineData.ignitionType)                                                                 'Ignition Enable Type

                ' A zero byte fills the eprom version slot rather than any stored value, which
                ' keeps the slot's position fixed.
                b = 0
                bw.Write(b)                                                                                       'Eprom version

                ' Voltages, angles, currents and timing settings, each as wide as the field's
                ' declared type.
                bw.Write(engineData.tpsSensorMaxVolts)                                                            'Tps sensor maximum voltage when fully closed
                bw.Write(engineData.tpsSensorMinVolts)                                                            'Tps sensor minimum voltage when fully open
                bw.Write(engineData.triggerReferenceAngle)                                                        'Trigger reference angle in relation to top dead center
                bw.Write(engineData.minOpenTime)                                                                  'Min opentime
                bw.Write(engineData.peakCurrent)                                                                  'Peak current
                bw.Write(engineData.holdCurrent)                                                                  'Hold current
                bw.Write(engineData.fuelAngle)                                                                    'Fuel angle for closed-loop fuel

                ' The primary and secondary rev limits are each stored as an rpm followed by its
                ' type.
                bw.Write(engineData.primaryRevLimitRpm)
                bw.Write(engineData.primaryRevLimitType)
                bw.Write(engineData.secondaryRevLimitRpm)
                bw.Write(engineData.secondaryRevLimitType)

                ' Fuel and ignition enable flags. BinaryWriter writes a Boolean as one byte, so
                ' the size of each flag depends on whether engineData declares it Boolean or a
                ' wider type.
                bw.Write(engineData.fuelEnable)                                                                   'Fuel Enable
                bw.Write(engineData.fuelCompAirEnable)                                                            'Fuel Air Comp Enable
                bw.Write(engineData.fuelCompWaterEnable)                                                          'Fuel Water Comp Enable
                bw.Write(engineData.fuelCompBatteryEnable)                                                        'Fuel Battery Comp Enable
                bw.Write(engineData.fuelCompStartingEnable)                                                       'Fuel Starting Comp Enable
                bw.Write(engineData.fuelCompAccelEnable)                                                          'Fuel Accel Comp Enable
                bw.Write(engineData.fuelCompDecelEnable)                                                          'Fuel Decel Comp Enable
                bw.Write(engineData.ignitionEnable)                                                               'Ignition Enable
                bw.Write(engineData.ignitionCompAirEnable)                                                        'Ignition Air Comp Enable
                bw.Write(engineData.ignitionCompWaterEnable)                                                      'Ignition Water Comp Enable
                bw.Write(engineData.ignitionCompStartingEnable)                                                   'Ignition Start Comp Enable
                bw.Write(engineData.startingFuelComp1)                                                            'Starting Fuel Comp 1
                bw.Write(engineData.startingFuelComp2)                                                            'Starting Fuel Comp 2
                bw.Write(engineData.startingFuelComp3)                                                            'Starting Fuel Comp 3
                bw.Write(engineData.startingFuelComp4)                                                            'Starting Fuel Comp 4
                bw.Write(engineData.startingFuelRevolutions)                                                      'Starting Fuel Revolutions
                bw.Write(engineData.startingFuelRpm)                                                              'Starting Fuel Rpm Threshold
                bw.Write(engineData.startingFuelPrimingPulse)                                                     'Starting Fuel Priming Pulse
                bw.Write(engineData.startingIgnitionAngle)                                                        'Starting Ignition Angle
                bw.Write(engineData.startingIgnitionRpm)                                                          'Starting Ignition Rpm

                ' The five accel compensation values are followed directly by the three decel
                ' values, and they must stay in that order.
                bw.Write(engineData.accelFuelCompTpsRateOfChangeMin)                                              'Accel Fuel Comp Tps rate of Change Minimum
                bw.Write(engineData.accelFuelCompInitial)                                                         'Accel Fuel Comp Initial
                bw.Write(engineData.accelFuelCompCounterMax)                                                      'Accel Fuel Comp Counter Maximum
                bw.Write(engineData.accelFuelCompTpsPercentMin)                                                   'Accel Fuel Comp Tps Percent Minimum
                bw.Write(engineData.accelFuelCompRpm)                                                             'Accel Fuel Comp Rpm Threshold

                bw.Write(engineData.decelFuelCompRpm)                                                             'Decel Fuel Comp Rpm Threshold
                bw.Write(engineData.decelFuelCompMinTpsPercent)                                                   'Decel Fuel Comp Minimum Tps Percent
                bw.Write(engineData.decelFuelCompRpmDelta)                                                        'Decel Fuel Comp Rpm Delta

                ' Seven one-dimensional arrays are written back to back, each for its full current
                ' length with no count stored. The offset of each one therefore depends on the
                ' lengths of all arrays before it.
                For i = 0 To UBound(engineData.chargeTimeArray)                                                 'Charge Time Array
                    bw.Write(engineData.chargeTimeArray(i))
                Next i

                For i = 0 To UBound(engineData.batteryFuelCompArray)                                            'Battery Fuel Comp Array
                    bw.Write(engineData.batteryFuelCompArray(i))
                Next i

                For i = 0 To UBound(engineData.cylinderCompIgnitionArray)                                       'Cylinder Comp Array
                    bw.Write(engineData.cylinderCompIgnitionArray(i))
                Next i

                For i = 0 To UBound(engineData.digitalOutputType)                                               'Digital Output Type Array
                    bw.Write(engineData.digitalOutputType(i))
                Next i

                For i = 0 To UBound(engineData.digitalOutputValues)                                             'Digital Output Values Array
                    bw.Write(engineData.digitalOutputValues(i))
                Next i

                For i = 0 To UBound(engineData.digitalInputType)                                                'Digital Input Array
                    bw.Write(engineData.digitalInputType(i))
                Next i

                For i = 0 To UBound(engineData.extraArray)                                                      'Extra rev drop time array
                    bw.Write(engineData.extraArray(i))
                Next i

                ' Idle air control enable, polarity, type and proportional gain come first,
                ' followed by a two-byte placeholder and then the desired positions and rpm
                ' settings.
                bw.Write(engineData.iacEnable)                                                                    'Iac Enable
                bw.Write(engineData.iacPolarity)                                                                  'Iac Polarity
                bw.Write(engineData.iacType)                                                                      'Iac Type
                bw.Write(engineData.iacGainP)                                                                     'Iac Gain P

                ' A two-byte Int16 zero that holds the slot between the P gain and the desired
                ' positions. Because dummy is declared Int16, it always occupies exactly two
                ' bytes.
                Dim dummy As Int16 = 0                                                                            'Dummy value
                bw.Write(dummy)

                bw.Write(engineData.iacDesiredPositionStart)                                                      'Iac Desired Start Position
                bw.Write(engineData.iacDesiredPositionPark)                                                       'Iac Desired Park Position
                bw.Write(engineData.iacDesiredPositionMin)                                                        'Iac Desired Min Position
                bw.Write(engineData.iacDesiredPositionMax)                                                        'Iac Desired Max Position
                bw.Write(engineData.iacIdleRpm0)                                                                  'Iac Idle Rpm 0
                bw.Write(engineData.iacIdleRpm1)                                                                  'Iac Idle Rpm 1
                bw.Write(engineData.iacRpmStart)                                                                  'Iac Rpm Start
                bw.Write(engineData.iacTpsPercent)                                                                'Iac Tps Percent
                bw.Write(engineData.iacRpmDeadBand)                                                               'Iac Rpm DeadBand

                bw.Write(engineData.everOtherRevOpenTime)                                                         'Every Other rev Open Time
                bw.Write(engineData.everyOtherRevOpenTimeEnable)                                                  'Every Other rev enable
                bw.Write(engineData.peakAndHoldEnable)                                                            'PeakAndHold Enable

                ' Only the first four data acquisition list entries go here. Entries 4 through 8
                ' are written much later, after the PWM tables, so the list is split across two
                ' places in the file.
                bw.Write(engineData.dataAcqSaveList(0))                                                           'Data acq list 0-3
                bw.Write(engineData.dataAcqSaveList(1))
                bw.Write(engineData.dataAcqSaveList(2))
                bw.Write(engineData.dataAcqSaveList(3))

                bw.Write(engineData.iacDesiredPositionManual)                                                     'manual desired iac position
                bw.Write(engineData.iacManualFlag)                                                                'iac manual position flag

                bw.Write(engineData.yfzConfig)                                                                    '1 = yfz, 2 = yfz lfa, else conventional

                ' Barometer type, channel and latch are stored as three consecutive values.
                bw.Write(engineData.barometerType)                                                                'Barometer Type 0 - normal, 1-frequency
                bw.Write(engineData.barometerChannel)
                bw.Write(engineData.barometerLatch)

                bw.Write(engineData.fuelCompBaroEnable)                                                           'Fuel Baro Comp Enable
                bw.Write(engineData.ignitionCompBaroEnable)                                                       'Ignition Baro Comp Enable
                bw.Write(engineData.lambdaEnable)                                                                 'Lambda Enable

                ' The baro compensation arrays for fuel and then ignition, each written for its
                ' full length.
                For i = 0 To UBound(engineData.baroFuelCompArray)                                                'Baro Comp Array
                    bw.Write(engineData.baroFuelCompArray(i))
                Next i

                For i = 0 To UBound(engineData.baroIgnCompArray)                                                 'Baro Ign Array
                    bw.Write(engineData.baroIgnCompArray(i))
                Next i

                ' Second table block, mirroring the first with the condition inverted. With
                ' usingSecondaryTablesFlag False the swapped tables go here; with it True the raw
                ' tables do. Together the two blocks store each set exactly once.
                If Not usingSecondaryTablesFlag Then
                    ' Same row-major order and bounds as in the first block, so a table written
                    ' here has the same byte size as its counterpart there when the arrays share
                    ' dimensions.
                    For i = 0 To UBound(arrayData.fuelSwapped, 1)                                                  'Fuel array (Swapped)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            bw.Write(arrayData.fuelSwapped(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)                                              'Ignition Array (Swapped)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            bw.Write(arrayData.ignitionSwapped(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)                                         'DesiredLambda Array (Swapped)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            bw.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next j
                    Next i
                Else
                    ' The raw tables land here when the flag is True, written in the same
                    ' row-major order.
                    For i = 0 To UBound(arrayData.fuel.raw, 1)                                                  'Fuel array
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            bw.Write(arrayData.fuel.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.ignition.raw, 1)                                             'Ignition Array
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            bw.Write(arrayData.ignition.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)                                         'DesiredLambda Array
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            bw.Write(arrayData.desiredLambda.raw(i, j))
                        Next j
                    Next i
                End If

                ' Trigger and sync polarity and peak settings follow the second table block.
                bw.Write(engineData.triggerPolarityType)                                                           'Trigger wheel polarity
                bw.Write(engineData.triggerPeakType)                                                               'Trigger sensor peak voltage
                bw.Write(engineData.syncPolarityType)                                                              'Sync pulse polarity
                bw.Write(engineData.syncPeakType)                                                                  'Sync sensor peak voltage

                bw.Write(engineData.lambdaSensorType)                                                              'Lambda Sensor Type
                bw.Write(engineData.lambdaSensorChannel)
                ' Second write of lambdaEnable, the first being beside the baro compensation
                ' flags, so the same value occupies two offsets.
                bw.Write(engineData.lambdaEnable)
                bw.Write(engineData.lambdaTransport)
                bw.Write(engineData.lambdaResponse)
                bw.Write(engineData.lambdaCal_0V)
                bw.Write(engineData.lambdaCal_5V)
                bw.Write(engineData.lambdaCal_1_Lambda_Volt)
                bw.Write(engineData.lambdaMaxStfEvents)
                bw.Write(engineData.lambdaMaxStf)
                bw.Write(engineData.lambdaMaxLtf)
                bw.Write(engineData.lambdaLtfStep)
                bw.Write(engineData.lambdaStfStep)
                bw.Write(engineData.lambdaDeadband)
                bw.Write(engineData.lambdaMaxTpsRate)
                bw.Write(engineData.lambdaMinTemp)
                ' Flood clear enable sits inside the lambda group, between the lambda temperature
                ' minimum and the lambda rpm deadband.
                bw.Write(engineData.floodClearEnable)                                                              'Enable/Disable flood clear
                bw.Write(engineData.lambdaRpmDeadband)                                                             'Lambda rpm deadband
                bw.Write(engineData.lambdaLoadDeadBand)                                                            'Lambda load deadband
                bw.Write(engineData.lambdaStartupDelay)                                                            'Lambda startup delay
                bw.Write(engineData.lambdaStfDeadband)                                                             'Lambda Stf Deadband
                ' The rev limit deadbands are stored here, far from the rev limit rpm and type
                ' values written earlier.
                bw.Write(engineData.primaryRevLimitDeadband)                                                       'Primary Revlimit Deadband
                bw.Write(engineData.secondaryRevLimitDeadband)                                                     'Secondary Revlimit Deadband

                ' Data acquisition start settings: channel, and/or selector, condition and update
                ' count maximum. The start value and the greater/less choice are written much
                ' later.
                bw.Write(engineData.dataAcqStartChannel)                                                           'Data acq start channel
                bw.Write(engineData.dataAcqStartAndOr)                                                             'Data acq start and Or
                bw.Write(engineData.dataAcqStartCondition)                                                         'Data acq start condition
                bw.Write(engineData.dataAcqUpdateCountMax)                                                         'Data acq update count max

                ' Eight analog channels, with the count fixed at 0 To 7 rather than taken from the
                ' arrays. Each channel writes its 8 name entries and then 4 calibration pairs with
                ' scale and offset interleaved. Channel 0 therefore comes out as name(0..7),
                ' scale(0), offset(0), scale(1), offset(1) and so on, before channel 1 starts.
                For k As Integer = 0 To 7                                                                          'Analog Channel Name
                    For m As Integer = 0 To 7
                        bw.Write(engineData.analogChannelName(k).nameArray(m))
                    Next m
                    For m As Integer = 0 To 3
                        bw.Write(engineData.analogChannelScale(k).calArray(m))
                        bw.Write(engineData.analogChannelOffset(k).calArray(m))
                    Next m
                Next k
                ' A single enable value covers the frequency channels and precedes their records.
                bw.Write(engineData.frequencyChannelEnable)
                ' Four frequency channels, each with 8 name entries and 4 scale values. Unlike the
                ' analog channels there is no offset, so each frequency channel record is shorter.
                For k As Integer = 0 To 3                                                                         'Frequency channel name
                    For m As Integer = 0 To 7
                        bw.Write(engineData.frequencyChannelName(k).nameArray(m))
                    Next m
                    For m As Integer = 0 To 3
                        bw.Write(engineData.frequencyChannelScale(k).calArray(m))
                    Next m
                Next k

                ' Lower then upper bound for each analog sensor, in pairs: tps, air temp, water
                ' temp, map, barometer.
                bw.Write(engineData.tpsSensorLowerBounds)                                                          'Analog sensor bounds - tps
                bw.Write(engineData.tpsSensorUpperBounds)
                bw.Write(engineData.airTempLowerBounds)                                                            'Analog sensor bounds - airtemp
                bw.Write(engineData.airTempUpperBounds)
                bw.Write(engineData.waterTempLowerBounds)                                                          'Analog sensor bounds - watertemp
                bw.Write(engineData.waterTempUpperBounds)
                bw.Write(engineData.mapSensorLowerBounds)                                                          'Analog sensor bounds - map
                bw.Write(engineData.mapSensorUpperBounds)
                bw.Write(engineData.barometerLowerBounds)                                                          'Analog sensor bounds - baro
                bw.Write(engineData.barometerUpperBounds)

                bw.Write(engineData.peakAndHoldAdaptiveEnable)                                                     'Peak And Hold adaptive enable flag

                ' Eight entries written as interleaved triples of delay, duty and flyback, so
                ' entry k's three values sit together in the file rather than in three separate
                ' runs.
                For k As Integer = 0 To 7                                                                         'PeakAndHoldArray
                    bw.Write(engineData.peakAndHoldDelay(k))
                    bw.Write(engineData.peakAndHoldDuty(k))
                    bw.Write(engineData.peakAndHoldFlyback(k))
                Next k

                bw.Write(engineData.basicModeEnable)                                                              'Basic Mode Enable
                bw.Write(engineData.basicModeRevLimitBump)                                                        'Basic Mode Rev Limit Bump
                ' Three basic mode entries, interleaving the fuel and ignition values for each
                ' index.
                For k As Integer = 0 To 2                                                                         'Basic Mode Array
                    bw.Write(engineData.basicModeFuelArray(k))
                    bw.Write(engineData.basicModeIgnitionArray(k))
                Next k
                ' Staged, boost rev limit, fast interrupt and PWM frequency index settings, each
                ' written as a single value.
                bw.Write(engineData.stagedEnable)                                                                 'Staged Enable
                bw.Write(engineData.stagedLoadIndex)                                                              'Staged Index
                bw.Write(engineData.stagedRpmIndex)
                bw.Write(engineData.boostRevLimitType)
                bw.Write(engineData.boostRevLimitMap)
                bw.Write(engineData.boostRevLimitDeadband)
                bw.Write(engineData.fastInterruptType)
                bw.Write(engineData.fastInterruptDelayIndex)
                bw.Write(engineData.pwmFrequencyIndexA)
                bw.Write(engineData.pwmFrequencyIndexB)

                ' Each PWM entry writes its enable, x type and y type, then its axis values as x,y
                ' pairs, then its 2D table row-major. The pair loop uses xArray's bound for both
                ' axes, so yArray needs at least as many entries as xArray. The table's own bounds
                ' are independent of the axes.
                For k As Integer = 0 To UBound(engineData.pwm)
                    bw.Write(engineData.pwm(k).enable)
                    bw.Write(engineData.pwm(k).xType)
                    bw.Write(engineData.pwm(k).yType)
                    For x = 0 To UBound(engineData.pwm(k).xArray)
                        bw.Write(engineData.pwm(k).xArray(x))
                        bw.Write(engineData.pwm(k).yArray(x))
                    Next x
                    For x = 0 To UBound(engineData.pwm(k).array, 1)                                               'PWM Array
                        For y = 0 To UBound(engineData.pwm(k).array, 2)
                            bw.Write(engineData.pwm(k).array(x, y))
                        Next y
                    Next x
                Next k

                ' Second part of the data acquisition list: indices 4 to 8, five entries,
                ' continuing the four written earlier.
                bw.Write(engineData.dataAcqSaveList(4))                                                           'Data acq list 4-8
                bw.Write(engineData.dataAcqSaveList(5))
                bw.Write(engineData.dataAcqSaveList(6))
                bw.Write(engineData.dataAcqSaveList(7))
                bw.Write(engineData.dataAcqSaveList(8))

                bw.Write(engineData.engineType)                                                                    'yamaha engine type
                bw.Write(engineData.modelType)                                                                     'yamaha model

                ' Each comp entry writes its load axis, then its temperature axis, then its 2D
                ' table row-major. Every length comes from the arrays themselves, so the sizes of
                ' all comp entries determine where the fuel angle array begins.
                For x = 0 To UBound(engineData.comp)
                    For i = 0 To UBound(engineData.comp(x).loadArray)                                            'Comp Load Array
                        bw.Write(engineData.comp(x).loadArray(i))
                    Next i

                    For i = 0 To UBound(engineData.comp(x).tempArray)                                            'Comp Temp Array
                        bw.Write(engineData.comp(x).tempArray(i))
                    Next i

                    For i = 0 To UBound(engineData.comp(x).array, 1)
                        For j = 0 To UBound(engineData.comp(x).array, 2)
                            bw.Write(engineData.comp(x).array(i, j))
                        Next j
                    Next i
                Next x

                For i = 0 To UBound(engineData.fuelAngleArray)                                                   'Fuel Angle Array
                    bw.Write(engineData.fuelAngleArray(i))
                Next i

                ' UIextraS and SIextraS are written one after the other, each for its full length.
                For i = 0 To UBound(engineData.UIextraS)
                    bw.Write(engineData.UIextraS(i))
                Next i

                For i = 0 To UBound(engineData.SIextraS)
                    bw.Write(engineData.SIextraS(i))
                Next i

                ' Two user temperature sensor types, then a fixed 4 by 3 resistance grid written
                ' row by row. All three values for x=0 come first, then x=1, through x=3, for 12
                ' values in total.
                bw.Write(engineData.user1TempSensorType)
                bw.Write(engineData.user2TempSensorType)
                For x = 0 To 3
                    For y = 0 To 2
                        bw.Write(engineData.tempSensorResistance(x, y))
                    Next y
                Next x

                ' Four analog cut records, each holding a channel, a type and two points, for
                ' eight point values across the four records.
                For x = 0 To 3
                    bw.Write(engineData.analogCutChannel(x))
                    bw.Write(engineData.analogCutType(x))
                    For y = 0 To 1
                        bw.Write(engineData.analogCutPoints(x, y))
                    Next y
                Next x
                ' A single user temperature enable closes the sensor group.
                bw.Write(engineData.userTempEnable)

                ' Upper then lower calibration for map and barometer, the ignition angle limits,
                ' the data acquisition start value and comparison, and then the traction control
                ' settings.
                bw.Write(engineData.mapSensorUpperCal)
                bw.Write(engineData.mapSensorLowerCal)
                bw.Write(engineData.barometerUpperCal)
                bw.Write(engineData.barometerLowerCal)
                bw.Write(engineData.ignitionAngleMax)
                bw.Write(engineData.ignitionAngleMin)
                bw.Write(engineData.dataAcqStartValue)
                bw.Write(engineData.dataAcqStartGreaterLess)
                bw.Write(engineData.tcType)
                bw.Write(engineData.tcEnable)
                ' Four traction control channels, then pairs of pulses, distances and average
                ' factors. Each is written by explicit index rather than by loop, so exactly these
                ' counts are written whatever the array sizes, and each array must have at least
                ' that many elements.
                bw.Write(engineData.tcChannel(0))
                bw.Write(engineData.tcChannel(1))
                bw.Write(engineData.tcChannel(2))
                bw.Write(engineData.tcChannel(3))
                bw.Write(engineData.tcPulses(0))
                bw.Write(engineData.tcPulses(1))
                bw.Write(engineData.tcDistance(0))
                bw.Write(engineData.tcDistance(1))
                bw.Write(engineData.tcAverageFactor(0))
                bw.Write(engineData.tcAverageFactor(1))
                bw.Write(engineData.tcDesiredValue)
                bw.Write(engineData.tcMaxIgnitionReduction)
                bw.Write(engineData.tcMaxIgnitionCutPercent)
                bw.Write(engineData.tcGainP)
                bw.Write(engineData.tcGainI)
                bw.Write(engineData.tcCutGainP)
                bw.Write(engineData.tcCutGainI)
                bw.Write(engineData.smallTableFlag)
                ' Eight cylinder tooth values and eight offset angles, written by explicit indices
                ' 0 to 7, so both arrays must have at least eight elements.
                bw.Write(engineData.cylinderTooth(0))
                bw.Write(engineData.cylinderTooth(1))
                bw.Write(engineData.cylinderTooth(2))
                bw.Write(engineData.cylinderTooth(3))
                bw.Write(engineData.cylinderTooth(4))
                bw.Write(engineData.cylinderTooth(5))
                bw.Write(engineData.cylinderTooth(6))
                bw.Write(engineData.cylinderTooth(7))
                bw.Write(engineData.cylinderOffsetAngle(0))
                bw.Write(engineData.cylinderOffsetAngle(1))
                bw.Write(engineData.cylinderOffsetAngle(2))
                bw.Write(engineData.cylinderOffsetAngle(3))
                bw.Write(engineData.cylinderOffsetAngle(4))
                bw.Write(engineData.cylinderOffsetAngle(5))
                bw.Write(engineData.cylinderOffsetAngle(6))
                bw.Write(engineData.cylinderOffsetAngle(7))
                bw.Write(engineData.lambdaUpperBounds)
                bw.Write(engineData.lambdaLowerBounds)
                bw.Write(engineData.syncTooth)
                bw.Write(engineData.airTempFilterType)
                bw.Write(engineData.waterTempFilterType)
                bw.Write(engineData.mapFilterType)
                bw.Write(engineData.tpsFilterType)
                bw.Write(engineData.baroFilterType)
                bw.Write(engineData.lambdaFilterType)
                ' Filter types for eight analog channels, written by explicit indices 0 to 7.
                bw.Write(engineData.analogChannelFilter(0))
                bw.Write(engineData.analogChannelFilter(1))
                bw.Write(engineData.analogChannelFilter(2))
                bw.Write(engineData.analogChannelFilter(3))
                bw.Write(engineData.analogChannelFilter(4))
                bw.Write(engineData.analogChannelFilter(5))
                bw.Write(engineData.analogChannelFilter(6))
                bw.Write(engineData.analogChannelFilter(7))
                bw.Write(engineData.fuelCompMapEnable)
                bw.Write(engineData.ignitionCompMapEnable)
                ' Map compensation is written as one triple per index: map point, fuel value,
                ' ignition value. The count comes from mapCompMapArray only, so the fuel and
                ' ignition arrays must be at least as long.
                For i = 0 To UBound(engineData.mapCompMapArray)
                    bw.Write(engineData.mapCompMapArray(i))
                    bw.Write(engineData.mapCompFuelArray(i))
                    bw.Write(engineData.mapCompIgnitionArray(i))
                Next i
                For i = 0 To UBound(engineData.digitalInputFixedAdvance)
                    bw.Write(engineData.digitalInputFixedAdvance(i))
                Next i
                bw.Write(engineData.lambdaMinRpm)
                bw.Write(engineData.lambdaMaxRpm)
                bw.Write(engineData.lambdaMinLoad)
                bw.Write(engineData.lambdaMaxLoad)
                ' Each user entry writes enable, type and channel, then its type and channel
                ' arrays interleaved. typeArray's bound sets the count for both arrays.
                For i = 0 To UBound(engineData.user)
                    bw.Write(engineData.user(i).enable)
                    bw.Write(engineData.user(i).type)
                    bw.Write(engineData.user(i).channel)
                    For j = 0 To UBound(engineData.user(i).typeArray)
                        bw.Write(engineData.user(i).typeArray(j))
                        bw.Write(engineData.user(i).channelArray(j))
                    Next
                Next i
                bw.Write(engineData.smartCoilEnable)
                bw.Write(engineData.infoLightEnable1)
                bw.Write(engineData.infoLightEnable2)
                ' Cylinder fuel compensation type, then its input array, then its value table
                ' row-major, then the idle rpm bumps. cylinderCompFuelEnable is written after all
                ' of these, not beside the type.
                bw.Write(engineData.cylinderCompFuelType)
                For i = 0 To UBound(engineData.cylinderCompFuelInputArray)
                    bw.Write(engineData.cylinderCompFuelInputArray(i))
                Next i
                For x = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                    For y = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                        bw.Write(engineData.cylinderCompFuelValueArray(x, y))
                    Next
                Next
                For i = 0 To UBound(engineData.iacRpmBump)
                    bw.Write(engineData.iacRpmBump(i))
                Next i
                bw.Write(engineData.cylinderCompFuelEnable)
                ' Four frequency channel filters, written by explicit index.
                bw.Write(engineData.frequencyChannelFilter(0))
                bw.Write(engineData.frequencyChannelFilter(1))
                bw.Write(engineData.frequencyChannelFilter(2))
                bw.Write(engineData.frequencyChannelFilter(3))
                bw.Write(engineData.iacRpmFilterType)

                ' Traction control minimums and the desired-value table. Unlike the PWM entries,
                ' this table writes its x and y types first, then its 2D values row-major, and
                ' only then the x axis followed by the y axis, each written whole rather than
                ' interleaved.
                bw.Write(engineData.tcMinTps)
                bw.Write(engineData.tcMinNonDrivenSpeed)
                bw.Write(engineData.tcDesiredArray.xType)
                bw.Write(engineData.tcDesiredArray.yType)
                For x = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For y = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        bw.Write(engineData.tcDesiredArray.array(x, y))
                    Next
                Next
                For i = 0 To UBound(engineData.tcDesiredArray.xArray)
                    bw.Write(engineData.tcDesiredArray.xArray(i))
                Next i
                For i = 0 To UBound(engineData.tcDesiredArray.yArray)
                    bw.Write(engineData.tcDesiredArray.yArray(i))
                Next i
                ' 0 To 83 writes 84 zero bytes of reserved space between the traction table and
                ' the digital names.
                b = 0
                For i = 0 To 83
                    bw.Write(b)
                Next
                ' Digital input names, then digital output names. Each entry writes every element
                ' of its nameArray, with the count taken from that entry's own array.
                For x = 0 To UBound(engineData.digitalInputName)
                    For y = 0 To UBound(engineData.digitalInputName(x).nameArray)
                        bw.Write(engineData.digitalInputName(x).nameArray(y))
                    Next
                Next
                For x = 0 To UBound(engineData.digitalOutputName)
                    For y = 0 To UBound(engineData.digitalOutputName(x).nameArray)
                        bw.Write(engineData.digitalOutputName(x).nameArray(y))
                    Next
                Next
                ' Lambda display and stoichiometric ratios, digital input direction, and the idle
                ' air control rate and start time are the last settings before the trailing
                ' padding.
                bw.Write(engineData.lambdaDisplayType)
                bw.Write(engineData.lambdaPrimaryStochRatio)
                bw.Write(engineData.lambdaSecondaryStochRatio)
                bw.Write(engineData.digitalInputDirection)
                bw.Write(engineData.iacUpdateRate)
                bw.Write(engineData.iacStartTime)

                ' 0 To 250 writes 251 zero bytes of trailing reserved space.
                b = 0
                For i = 0 To 250
                    bw.Write(b)
                Next
                ' Two-byte end marker, 0x55 then 0xAA. These are the final writes, so their
                ' presence at the end of the file shows the writer reached the last field.
                bw.Write(CType(&H55, Byte))       'End of data marker
                bw.Write(CType(&HAA, Byte))

            End Using

            ' Runs only after End Using has flushed and closed the file. Path.GetFileName shows
            ' just the name, without its folder.
            myMsgBox("Data saved to: " & vbNewLine & Path.GetFileName(FileName), myMsgBoxType.Ok)

        Catch excp As Exception
            ' Any failure from creating or writing the file lands here. Err.Description holds the
            ' VB error text for the caught exception, and the exception is not rethrown, so the
            ' caller carries on as if the call had returned normally.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, msgBoxTitle)
        End Try

    End Sub

#End Region

End Class
