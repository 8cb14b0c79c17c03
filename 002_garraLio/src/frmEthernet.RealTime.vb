' Decodes realtime packets from the engine controller into the shared frmGlobal.realTimeData and
' compFactors records, and fetches the compensation, desired-lambda and fuel tables over UDP.
' decodeRealTime converts big-endian byte pairs, signed through SignedIntConversion or unsigned as
' high*256+low, then derives values in a fixed order. DecodeUserOutputs runs after the output
' status bytes, CalSystemData after the temperature raw value, the AFR rescale after the
' secondary-table flag, and CalUserData last. Each Read function sends a five-byte 'P','E' request
' on sendingUdpClient, blocks on receivingUdpClient, and writes its target data only when the
' reply has the expected size. Their Boolean named failed is True when data was decoded, and False
' when the ECU is offline, Receive throws or the reply is the wrong size.
Option Strict On
Option Explicit On
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet


    ''' <summary>
    ''' Unpacks one realtime reply into frmGlobal.realTimeData and frmGlobal.compFactors, in place
    ''' and with no locking, so readers of those records can see a packet half applied. Every
    ''' multi-byte field is big-endian: high byte first. Signed fields go through
    ''' SignedIntConversion and are then divided by a fixed scale. For example, air bytes 0x00,0xFA
    ''' give 250, and 250/10 = 25.0. Bytes 0-3 are not read here. Some values are adjusted again
    ''' later in the method, so the order of the steps matters.
    ''' </summary>
    Private Sub decodeRealTime(ByVal receiveBytes() As Byte)

        ' a reply too short to hold every field is ignored
        If receiveBytes Is Nothing OrElse receiveBytes.Length < 268 Then
            ' 268 is the smallest length for which index 267, the highest index read below
            ' (tcDesiredValue), is valid. A shorter or missing reply leaves every field holding
            ' the previous packet's values.
            Return
        End If

        ' here we reconstruct all the realtimeData
        ' (likely should all be put into a structure, rather than existing as indivdual public variables)
        ' (certainly replace all the indivual bytearrays with single larger array further up chain)


        '4, 5 RPM
        frmGlobal.realTimeData.rpm.cal = receiveBytes(4) * 256 + receiveBytes(5)
        '6,7   (air) 
        frmGlobal.realTimeData.air.cal = CSng(SignedIntConversion(receiveBytes(6), receiveBytes(7)) / 10)
        '8,9   (coolant) 
        frmGlobal.realTimeData.water.cal = CSng(SignedIntConversion(receiveBytes(8), receiveBytes(9)) / 10)
        '10,11   (tps)
        frmGlobal.realTimeData.tps.cal = CSng(SignedIntConversion(receiveBytes(10), receiveBytes(11)) / 10)
        '12,13    (map)
        frmGlobal.realTimeData.map.cal = CSng(SignedIntConversion(receiveBytes(12), receiveBytes(13)) / 100)
        '14,15   (fuel)
        frmGlobal.realTimeData.fuel.cal = CSng(SignedIntConversion(receiveBytes(14), receiveBytes(15)) / 100)
        '16    (crank errors)
        frmGlobal.realTimeData.crankErrorCount = receiveBytes(16)
        '17,18   (ignition)
        frmGlobal.realTimeData.ignition.cal = CSng(SignedIntConversion(receiveBytes(17), receiveBytes(18)) / 10)
        '19,20   (batt)
        frmGlobal.realTimeData.battery.cal = CSng(SignedIntConversion(receiveBytes(19), receiveBytes(20)) / 100)
        '21,22           user 1
        frmGlobal.realTimeData.userAnalog(0).cal = CSng(SignedIntConversion(receiveBytes(21), receiveBytes(22)) / 1000)
        '23,24           user 2
        frmGlobal.realTimeData.userAnalog(1).cal = CSng(SignedIntConversion(receiveBytes(23), receiveBytes(24)) / 1000)
        '25,26           user 3
        frmGlobal.realTimeData.userAnalog(2).cal = CSng(SignedIntConversion(receiveBytes(25), receiveBytes(26)) / 1000)
        '27,28           user 4
        frmGlobal.realTimeData.userAnalog(3).cal = CSng(SignedIntConversion(receiveBytes(27), receiveBytes(28)) / 1000)
        '29,30           user 5
        frmGlobal.realTimeData.userAnalog(4).cal = CSng(SignedIntConversion(receiveBytes(29), receiveBytes(30)) / 1000)
        '31,32           user 6
        frmGlobal.realTimeData.userAnalog(5).cal = CSng(SignedIntConversion(receiveBytes(31), receiveBytes(32)) / 1000)
        '33,34           user 7
        frmGlobal.realTimeData.userAnalog(6).cal = CSng(SignedIntConversion(receiveBytes(33), receiveBytes(34)) / 1000)
        '35,36           user 8
        frmGlobal.realTimeData.userAnalog(7).cal = CSng(SignedIntConversion(receiveBytes(35), receiveBytes(36)) / 1000)
        '37,38   (fuel angle)
        frmGlobal.realTimeData.fuelAngle = CSng(SignedIntConversion(receiveBytes(37), receiveBytes(38)) / 10)
        '39,40   (baro)
        frmGlobal.realTimeData.barometer.cal = CSng(SignedIntConversion(receiveBytes(39), receiveBytes(40)) / 100)
        '41,42
        frmGlobal.realTimeData.fuelDisableUserInputs = receiveBytes(42)
        '43,44
        frmGlobal.realTimeData.ignitionDisableUserInputs = receiveBytes(44)
        '45 - input status (checking for ident etc)
        frmGlobal.realTimeData.inputStatus = receiveBytes(45)
        '46,47 - enables and IO status
        frmGlobal.realTimeData.output1Status = receiveBytes(46)
        ' Both output status bytes must be stored before DecodeUserOutputs is called further down,
        ' because that routine reads them to set userOutput(0..8).
        frmGlobal.realTimeData.output2Status = receiveBytes(47)
        '48 - system status
        frmGlobal.realTimeData.systemStatus1 = receiveBytes(48)
        '49,50,51,52   - lookup axis
        frmGlobal.realTimeData.lookupLoad1 = receiveBytes(49)
        ' The four lookup axis bytes are copied unscaled, one byte each.
        frmGlobal.realTimeData.lookupLoad2 = receiveBytes(50)
        frmGlobal.realTimeData.lookupRpm1 = receiveBytes(51)
        frmGlobal.realTimeData.lookupRpm2 = receiveBytes(52)
        '53 p2 system status
        frmGlobal.realTimeData.p2SystemStatus = receiveBytes(53)
        '54 set p2 crankStatus (callibration if G4X)
        frmGlobal.realTimeData.p2CrankStatus = receiveBytes(54)
        '55 set p2 injector status
        frmGlobal.realTimeData.p2InjectorStatus = receiveBytes(55)
        '56 set p2 coil status
        frmGlobal.realTimeData.p2CoilStatus = receiveBytes(56)
        '57,58
        frmGlobal.realTimeData.digitalOutputEnable1 = receiveBytes(57)
        ' The two enable bytes are stored as whole bytes. No bits are split out of them here.
        frmGlobal.realTimeData.digitalOutputEnable2 = receiveBytes(58)
        '59 digital output current
        frmGlobal.realTimeData.digitalOutputCurrent.cal = CSng(receiveBytes(59) / 10)
        '60,61  tps count
        frmGlobal.realTimeData.tpsVolts = CSng((receiveBytes(60) * 256 + receiveBytes(61)) / 1000)
        '62,63   duty (fuel)
        frmGlobal.realTimeData.duty.cal = CSng(((receiveBytes(62) * 256 + receiveBytes(63)) / 100))


        'zero one byte
        'packet events

        'TimeSinceIdent(0,1,2?)

        'status 3?

        DecodeUserOutputs()

        'zero one
        'zero word
        '64, 65   (map)
        frmGlobal.realTimeData.map.raw = CSng((receiveBytes(64) * 256 + receiveBytes(65)) / 64)
        '66,67    (tps) 
        frmGlobal.realTimeData.tps.raw = CSng((receiveBytes(66) * 256 + receiveBytes(67)) / 64)
        '68,69    (air) 
        frmGlobal.realTimeData.air.raw = CSng((receiveBytes(68) * 256 + receiveBytes(69)) / 64)
        '70,71    (coolant)
        frmGlobal.realTimeData.water.raw = CSng((receiveBytes(70) * 256 + receiveBytes(71)) / 64)
        '72,73   (battery)
        frmGlobal.realTimeData.battery.raw = CSng((receiveBytes(72) * 256 + receiveBytes(73)) / 64)
        '74,75           user 1
        frmGlobal.realTimeData.userAnalog(0).raw = CSng((receiveBytes(74) * 256 + receiveBytes(75)) / 64)
        '76,77           user 2
        frmGlobal.realTimeData.userAnalog(1).raw = CSng((receiveBytes(76) * 256 + receiveBytes(77)) / 64)
        '78,79           user 3
        frmGlobal.realTimeData.userAnalog(2).raw = CSng((receiveBytes(78) * 256 + receiveBytes(79)) / 64)
        '80,81           user 4
        frmGlobal.realTimeData.userAnalog(3).raw = CSng((receiveBytes(80) * 256 + receiveBytes(81)) / 64)
        '82,83           user 5
        frmGlobal.realTimeData.userAnalog(4).raw = CSng((receiveBytes(82) * 256 + receiveBytes(83)) / 64)
        '84,85           user 6
        frmGlobal.realTimeData.userAnalog(5).raw = CSng((receiveBytes(84) * 256 + receiveBytes(85)) / 64)
        '86,87           user 7
        frmGlobal.realTimeData.userAnalog(6).raw = CSng((receiveBytes(86) * 256 + receiveBytes(87)) / 64)
        '88,89           user 8
        frmGlobal.realTimeData.userAnalog(7).raw = CSng((receiveBytes(88) * 256 + receiveBytes(89)) / 64)
        '90,91   (Digital Output Current)
        frmGlobal.realTimeData.digitalOutputCurrent.raw = CSng((receiveBytes(90) * 256 + receiveBytes(91)) / 64)
        ' 92,93   not defined
        '94, 95 (temp)
        frmGlobal.realTimeData.systemTemperature.raw = CSng(((receiveBytes(94) * 256.0 + receiveBytes(95)) / 64))
        ' This call must stay after systemTemperature.raw is set from bytes 94 and 95, because
        ' CalSystemData computes systemTemperature.cal from that raw value.
        CalSystemData()
        '96
        frmGlobal.realTimeData.digitalInput(0) = receiveBytes(96)
        '97
        frmGlobal.realTimeData.digitalInput(1) = receiveBytes(97)
        '98
        frmGlobal.realTimeData.digitalInput(2) = receiveBytes(98)
        '99
        frmGlobal.realTimeData.digitalInput(3) = receiveBytes(99)
        '100
        frmGlobal.realTimeData.digitalInput(4) = receiveBytes(100)
        '101
        frmGlobal.realTimeData.digitalInput(5) = receiveBytes(101)
        '102
        frmGlobal.realTimeData.digitalInput(6) = receiveBytes(102)
        '103,104 freq 1
        frmGlobal.realTimeData.digitalInputFrequency(0).cal = CSng(SignedIntConversion(receiveBytes(103), receiveBytes(104)) / 5)
        '105,106    freq 2
        frmGlobal.realTimeData.digitalInputFrequency(1).cal = CSng(SignedIntConversion(receiveBytes(105), receiveBytes(106)) / 5)
        '107,108  freq 3
        frmGlobal.realTimeData.digitalInputFrequency(2).cal = CSng(SignedIntConversion(receiveBytes(107), receiveBytes(108)) / 5)
        '109,110    freq 4
        frmGlobal.realTimeData.digitalInputFrequency(3).cal = CSng(SignedIntConversion(receiveBytes(109), receiveBytes(110)) / 5)
        '111,112  - iac position
        frmGlobal.realTimeData.iacPosition = receiveBytes(111) * 256 + receiveBytes(112)
        '113,114 - lambda
        frmGlobal.realTimeData.lambda.cal = CSng(SignedIntConversion(receiveBytes(113), receiveBytes(114)) / 1000)
        '115 - lambdaDisable1 (lambda control failures mostly)
        frmGlobal.realTimeData.lambdaControlDisable1 = receiveBytes(115)
        '116,117 - desired Lambda
        frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = CSng(SignedIntConversion(receiveBytes(116), receiveBytes(117)) / 1000)
        '118,119  cumulative crank angle error counter
        frmGlobal.realTimeData.totalCrankErrors = CUShort((receiveBytes(118) * 256 + receiveBytes(119)))
        '120,121 - active DataAcq page being returned
        frmGlobal.realTimeData.dataAcqPage = CUShort((receiveBytes(120) * 256 + receiveBytes(121)))
        '122 - primary soft rev limit flag
        frmGlobal.realTimeData.primarySoftRevLimitFlag = receiveBytes(122)
        '123 - secondary soft rev limit
        frmGlobal.realTimeData.secondarySoftRevLimitFlag = receiveBytes(123)
        '124 - lambda control disable #2
        frmGlobal.realTimeData.lambdaControlDisable2 = receiveBytes(124)
        '125 - system status #2
        frmGlobal.realTimeData.systemStatus2 = receiveBytes(125)
        '126,127 - PTU->timeCounter (time in 10ms)
        frmGlobal.realTimeData.timeCounter = CUShort((receiveBytes(126) * 256 + receiveBytes(127)))
        '128,129 
        frmGlobal.realTimeData.basicModeFuelComp = CShort(SignedIntConversion(receiveBytes(128), receiveBytes(129)))
        '130,131 
        frmGlobal.realTimeData.basicModeIgnitionComp = CShort(SignedIntConversion(receiveBytes(130), receiveBytes(131)))
        'fuel disable word
        '41 is low byte, 132 is high byte
        frmGlobal.realTimeData.fuelDisable = CUShort(receiveBytes(41) + (receiveBytes(132) * CInt(256)))
        'ign disable word
        '43 is low byte, 133 is high byte
        frmGlobal.realTimeData.ignitionDisable = CUShort(receiveBytes(43) + (receiveBytes(133) * CInt(256)))
        '134 - sensor high status
        frmGlobal.realTimeData.sensorHighStatus = receiveBytes(134)
        '135
        frmGlobal.realTimeData.sensorHighStatusLatched = receiveBytes(135)
        '136
        frmGlobal.realTimeData.sensorLowStatus = receiveBytes(136)
        '137
        frmGlobal.realTimeData.sensorLowStatusLatched = receiveBytes(137)
        '138	byte	status Pwm[0].duty
        frmGlobal.realTimeData.pwmDuty(0) = receiveBytes(138)
        '139	byte	status Pwm[1].duty
        frmGlobal.realTimeData.pwmDuty(1) = receiveBytes(139)
        '140	byte	status Pwm[2].duty
        frmGlobal.realTimeData.pwmDuty(2) = receiveBytes(140)
        '141	byte	status Pwm[3].duty
        frmGlobal.realTimeData.pwmDuty(3) = receiveBytes(141)
        '142	byte	status Pwm[4].duty
        frmGlobal.realTimeData.pwmDuty(4) = receiveBytes(142)
        '143	byte	status Pwm[5].duty
        frmGlobal.realTimeData.pwmDuty(5) = receiveBytes(143)
        '144	byte	status Pwm[6].duty
        frmGlobal.realTimeData.pwmDuty(6) = receiveBytes(144)
        '145	byte	status Pwm[7].duty
        frmGlobal.realTimeData.pwmDuty(7) = receiveBytes(145)
        '146	byte	Spare
        frmGlobal.realTimeData.p2ConfigStatus1 = receiveBytes(146)
        '147	byte	Spare
        frmGlobal.realTimeData.p2ConfigStatus2 = receiveBytes(147)
        '148	byte	Spare
        frmGlobal.realTimeData.p2ConfigStatus3 = receiveBytes(148)
        '149,150 - set user voltage for temperature sensor #1
        frmGlobal.realTimeData.user1Temp.cal = CSng(SignedIntConversion(receiveBytes(149), receiveBytes(150)) / 10)
        '151,152 - set user voltage for temperature sensor #2
        frmGlobal.realTimeData.user2Temp.cal = CSng(SignedIntConversion(receiveBytes(151), receiveBytes(152)) / 10)
        '153,154 - wheelSpeed for the three front wheels
        frmGlobal.realTimeData.tcDrivenWheelSpeed(0) = CSng(SignedIntConversion(receiveBytes(153), receiveBytes(154)) / 10)
        ' Front wheel speeds use consecutive signed words at 153, 155 and 157, each divided by 10.
        ' For example, 0x01,0xF4 gives 500, which becomes 50.0.
        frmGlobal.realTimeData.tcDrivenWheelSpeed(1) = CSng(SignedIntConversion(receiveBytes(155), receiveBytes(156)) / 10)
        frmGlobal.realTimeData.tcDrivenWheelSpeed(2) = CSng(SignedIntConversion(receiveBytes(157), receiveBytes(158)) / 10)
        '159,160,161,162,163,164 - wheelSpeed for the three rear wheels
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(0) = CSng(SignedIntConversion(receiveBytes(159), receiveBytes(160)) / 10)
        ' Rear wheel speeds follow directly at 159, 161 and 163 with the same /10 scaling.
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(1) = CSng(SignedIntConversion(receiveBytes(161), receiveBytes(162)) / 10)
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(2) = CSng(SignedIntConversion(receiveBytes(163), receiveBytes(164)) / 10)
        '165,166 - TC slip percent
        frmGlobal.realTimeData.tcSlipPercent = CSng(SignedIntConversion(receiveBytes(165), receiveBytes(166)) / 10)
        '167 - bool status for tcRunning
        frmGlobal.realTimeData.tcRunning = receiveBytes(167)
        '168 - spare
        frmGlobal.realTimeData.otherStatus = receiveBytes(168)
        '169 - percent of cut from TC
        frmGlobal.realTimeData.tcIgnitionCutPercent = receiveBytes(169)
        '170,171 - rate of change of drivenWheelSpeed
        frmGlobal.realTimeData.tcWheelSpeedRateOfChange = CSng(SignedIntConversion(receiveBytes(170), receiveBytes(171)) / 10)
        '172 - spare
        frmGlobal.realTimeData.numberOfInjectors = receiveBytes(172)
        '173 - spare
        frmGlobal.realTimeData.numberOfCoils = receiveBytes(173)
        '174,175
        frmGlobal.realTimeData.chargeTime = CUShort((receiveBytes(174) * 256 + receiveBytes(175)))
        '176,177 IAC Desired RPM
        frmGlobal.realTimeData.iacDesiredRpm = SignedIntConversion(receiveBytes(176), receiveBytes(177))
        '178,179 IAC RPM
        frmGlobal.realTimeData.iacRpm = SignedIntConversion(receiveBytes(178), receiveBytes(179))

        ' bit 3 of system status #1 flags the secondary tables
        If (frmGlobal.realTimeData.systemStatus1 And 8) = 8 Then
            ' Recomputed on every packet from bit 3 (value 8) of systemStatus1. For example, a
            ' status of 0x0C sets the flag and 0x04 clears it. The AFR rescale near the end of
            ' this method reads the flag, so it must be set first.
            frmGlobal.usingSecondaryTablesFlag = True
        Else
            ' Cleared explicitly so a previous packet's True does not persist.
            frmGlobal.usingSecondaryTablesFlag = False
        End If


        '180	word	AirTempFuelComp;		//!< if(Sensor was good) LookupTable1D_8bit( &ptu->systemAFR, &rtd.aftfScaledTu, &rtd.airTempFuelComp);
        '182	word	WaterTempFuelComp;	//!< if(Sensor was good) LookupTable1D_8bit( &ptu->systemWTF, &rtd.wtfScaledTu, &rtd.waterTempFuelComp);
        '184	word	CrankingFuelComp;	//!< LookupTable1D_8bit( &ptu->systemCRK, &rtd.rpmScaledTu,  	 &rtd.crankingFuelComp);
        '186	word	AccelFuelComp;		//!< LookupTable1D_8bit( &ptu->systemAEC, &rtd.tpsScaledTu, 	 &rtd.accelFuelComp);
        '188	word	UserFuelComp[8];	//!< L LookupTable{1,2}D_8bit(&ptu->userAnalog[ii].systemComp.table,&rtd.userAnalog[ii].scaledTU,&rtd.userAnalog[ii].fuelComp);

        ' save compensations to an object that I'll use for graphing purposes
        frmGlobal.compFactors.airTempFuelComp = SignedIntConversion(receiveBytes(180), receiveBytes(181))
        ' The compensation words are kept as raw signed integers with no scaling. Bytes 180-239
        ' carry the same fields, in the same order, that ReadRealFactorsData reads from offset 4
        ' of its own reply.
        frmGlobal.compFactors.waterTempFuelComp = SignedIntConversion(receiveBytes(182), receiveBytes(183))
        frmGlobal.compFactors.crankingFuelComp = SignedIntConversion(receiveBytes(184), receiveBytes(185))
        frmGlobal.compFactors.accelFuelComp = SignedIntConversion(receiveBytes(186), receiveBytes(187))
        ' The eight user fuel compensations are consecutive words from 188 to 203, indexed 0 to 7.
        frmGlobal.compFactors.userFuelComp(0) = SignedIntConversion(receiveBytes(188), receiveBytes(189))
        frmGlobal.compFactors.userFuelComp(1) = SignedIntConversion(receiveBytes(190), receiveBytes(191))
        frmGlobal.compFactors.userFuelComp(2) = SignedIntConversion(receiveBytes(192), receiveBytes(193))
        frmGlobal.compFactors.userFuelComp(3) = SignedIntConversion(receiveBytes(194), receiveBytes(195))
        frmGlobal.compFactors.userFuelComp(4) = SignedIntConversion(receiveBytes(196), receiveBytes(197))
        frmGlobal.compFactors.userFuelComp(5) = SignedIntConversion(receiveBytes(198), receiveBytes(199))
        frmGlobal.compFactors.userFuelComp(6) = SignedIntConversion(receiveBytes(200), receiveBytes(201))
        frmGlobal.compFactors.userFuelComp(7) = SignedIntConversion(receiveBytes(202), receiveBytes(203))
        '204	word	AirTempIgnitionComp;	//!< if(Sensor was good) LookupTable1D_8bit( &ptu->systemAFRTime, &rtd.aftfScaledTu, &rtd.airTempIgnitionComp);
        '206	word	WaterTempIgnitionComp;	//!< if(Sensor was good) LookupTable1D_8bit( &ptu->systemWTFTime, &rtd.wtfScaledTu, &rtd.waterTempIgnitionComp);
        '208	word	UserIgnitionComp[8];	//!< L LookupTable{1,2}D_8bit(&ptu->userAnalog[ii].systemCompTime.table,&rtd.userAnalog[ii].scaledTU,&rtd.userAnalog[ii].ignitionComp);

        frmGlobal.compFactors.airTempIgnitionComp = SignedIntConversion(receiveBytes(204), receiveBytes(205))
        ' Ignition compensations continue at 204 with no gap after the fuel block.
        frmGlobal.compFactors.waterTempIgnitionComp = SignedIntConversion(receiveBytes(206), receiveBytes(207))
        ' The eight user ignition compensations occupy 208 to 223.
        frmGlobal.compFactors.userIgnitionComp(0) = SignedIntConversion(receiveBytes(208), receiveBytes(209))
        frmGlobal.compFactors.userIgnitionComp(1) = SignedIntConversion(receiveBytes(210), receiveBytes(211))
        frmGlobal.compFactors.userIgnitionComp(2) = SignedIntConversion(receiveBytes(212), receiveBytes(213))
        frmGlobal.compFactors.userIgnitionComp(3) = SignedIntConversion(receiveBytes(214), receiveBytes(215))
        frmGlobal.compFactors.userIgnitionComp(4) = SignedIntConversion(receiveBytes(216), receiveBytes(217))
        frmGlobal.compFactors.userIgnitionComp(5) = SignedIntConversion(receiveBytes(218), receiveBytes(219))
        frmGlobal.compFactors.userIgnitionComp(6) = SignedIntConversion(receiveBytes(220), receiveBytes(221))
        frmGlobal.compFactors.userIgnitionComp(7) = SignedIntConversion(receiveBytes(222), receiveBytes(223))
        '224	word	BatterVoltFuelComp;	//!< if(Sensor was good) LookupTable1D_8bit( &ptu->systemBVT, &rtd.bvtScaledTu, &rtd.batteryVoltFuelComp);
        frmGlobal.compFactors.batteryVoltFuelComp = SignedIntConversion(receiveBytes(224), receiveBytes(225))
        '226	word	FuelOpenTimeLookup;	//!< LookupTable2D_8bit((Table2D_LrBytes*)&ptu->systemFOT, &rtd.scaled_Pw1_rpm, &rtd.scaled_Pw1_loadAxis, &rtd.fuelOpenTimeLookup);
        frmGlobal.compFactors.fuelOpenTimeLookup = SignedIntConversion(receiveBytes(226), receiveBytes(227))
        '228	word	IgnitionAngleLookup;	//!< LookupTable2D_8bit((Table2D_LrBytes*)&ptu->systemIGA, &rtd.scaled_Pw1_rpm, &rtd.scaled_Pw1_loadAxis, &rtd.ignitionAngleLookup);
        frmGlobal.compFactors.ignitionAngleLookup = SignedIntConversion(receiveBytes(228), receiveBytes(229))
        '230	word	BarometerFuelComp;	//!< LookupTable1D_16bit( &ptu->systemBPF, &rtd.bpfScaledTu, &rtd.barometerFuelComp);
        frmGlobal.compFactors.barometerFuelComp = SignedIntConversion(receiveBytes(230), receiveBytes(231))
        '232	word	BarometerIgnitionComp;	//!< LookupTable1D_16bit( &ptu->systemBPT, &rtd.bptScaledTu, &rtd.barometerIgnitionComp);
        frmGlobal.compFactors.barometerIgnitionComp = SignedIntConversion(receiveBytes(232), receiveBytes(233))
        '234	word	LambdaStf;
        frmGlobal.compFactors.lambdaStf = SignedIntConversion(receiveBytes(234), receiveBytes(235))
        '236	word	LambdaLtf;
        frmGlobal.compFactors.lambdaLtf = SignedIntConversion(receiveBytes(236), receiveBytes(237))
        '238	word	TcIgnitionComp;
        frmGlobal.compFactors.tcIgnitionComp = SignedIntConversion(receiveBytes(238), receiveBytes(239))
        '244	word MapFuelComp	("fuel comp"	fmt: "%d"		min:-100.0	max:+100.0);	 //!< LookupTable1D_16bit( &ptu->systemBPF,  &rtd.mapScaledTu, &rtd.mapFuelComp     );
        frmGlobal.compFactors.mapFuelComp = SignedIntConversion(receiveBytes(244), receiveBytes(245))
        '246	word MapIgnitionComp["ign comp"	fmt: "%d"		min:-360.0	max:360];	  //!< LookupTable1D_16bit( &ptu->systemBPT,  &rtd.mapScaledTu, &rtd.mapIgnitionComp );
        frmGlobal.compFactors.mapIgnitionComp = SignedIntConversion(receiveBytes(246), receiveBytes(247))

        'words 250 on
        frmGlobal.compFactors.cylinderCompFuel(0) = SignedIntConversion(receiveBytes(250), receiveBytes(251))
        ' Eight per-cylinder fuel compensation words start at 250: cylinder n is at 250 + 2n, so
        ' index 7 ends at byte 265. Bytes 240-243 hold the fuel lookup axis bytes, which is why
        ' the map compensations above sit at 244 and 246, four bytes later than their place in the
        ' ReadRealFactorsData reply.
        frmGlobal.compFactors.cylinderCompFuel(1) = SignedIntConversion(receiveBytes(252), receiveBytes(253))
        frmGlobal.compFactors.cylinderCompFuel(2) = SignedIntConversion(receiveBytes(254), receiveBytes(255))
        frmGlobal.compFactors.cylinderCompFuel(3) = SignedIntConversion(receiveBytes(256), receiveBytes(257))
        frmGlobal.compFactors.cylinderCompFuel(4) = SignedIntConversion(receiveBytes(258), receiveBytes(259))
        frmGlobal.compFactors.cylinderCompFuel(5) = SignedIntConversion(receiveBytes(260), receiveBytes(261))
        frmGlobal.compFactors.cylinderCompFuel(6) = SignedIntConversion(receiveBytes(262), receiveBytes(263))
        frmGlobal.compFactors.cylinderCompFuel(7) = SignedIntConversion(receiveBytes(264), receiveBytes(265))
        'end words

        '240	byte		lookupLoad1Fuel;
        frmGlobal.realTimeData.lookupLoad1Fuel = receiveBytes(240)
        '241	byte		lookupLoad2Fuel;
        frmGlobal.realTimeData.lookupLoad2Fuel = receiveBytes(241)
        '242	byte		lookupRpm1Fuel;
        frmGlobal.realTimeData.lookupRpm1Fuel = receiveBytes(242)
        '243	byte		lookupRpm2Fuel;
        frmGlobal.realTimeData.lookupRpm2Fuel = receiveBytes(243)

        'byte	note: "Commanded two stage fuel is active ?"
        frmGlobal.realTimeData.stagedFlag = receiveBytes(248)
        'byte	TcDesiredValue( "Trac cntr tgt "	   fmt: "%d"	min: 0.0	max: 0.0);
        frmGlobal.realTimeData.tcDesiredValue = SignedIntConversion(receiveBytes(266), receiveBytes(267))
        ' a wideband reading is scaled by the active stoichiometric ratio
        If frmGlobal.engineData.lambdaDisplayType = DISPLAY_AFR Then
            ' When the display type is AFR, lambda.cal and the desired lambda are converted in
            ' place, so after this method they hold an air/fuel ratio, not a lambda. Because both
            ' are decoded fresh from the packet each time, the multiplication does not compound
            ' across packets. For example, a lambda of 1.000 with a stored ratio of 1470 gives
            ' 1.0*1470/100 = 14.7.
            If frmGlobal.usingSecondaryTablesFlag Then
                ' The secondary ratio is chosen when bit 3 of systemStatus1 was set on this
                ' packet.
                frmGlobal.realTimeData.lambda.cal = (frmGlobal.realTimeData.lambda.cal * frmGlobal.engineData.lambdaSecondaryStochRatio) / 100
                frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = (frmGlobal.realTimeData.lambdaControlDesiredLambda.cal * frmGlobal.engineData.lambdaSecondaryStochRatio) / 100
            Else
                ' The primary ratio is used otherwise. The same /100 scaling applies to both the
                ' measured and the desired value.
                frmGlobal.realTimeData.lambda.cal = (frmGlobal.realTimeData.lambda.cal * frmGlobal.engineData.lambdaPrimaryStochRatio) / 100
                frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = (frmGlobal.realTimeData.lambdaControlDesiredLambda.cal * frmGlobal.engineData.lambdaPrimaryStochRatio) / 100
            End If
        End If

        ' Runs last, so it works from the userAnalog and frequency cal values decoded above in
        ' this packet.
        CalUserData()

    End Sub


    ''' <summary>
    ''' Turns the calibrated channel values into user units using the per-channel offset and scale
    ''' from engineData. Analog channels subtract the offset and then multiply by the scale. For
    ''' example, a cal of 2.5 with an offset of 0.5 and a scale of 10 gives 20.
    ''' </summary>
    Private Sub CalUserData()
        Dim currentChannel As Integer
        ' Covers all eight user analog channels, indices 0 to 7 inclusive.
        For currentChannel = 0 To 7
            ' The offset is subtracted before scaling, so the offset is expressed in cal units,
            ' not user units.
            frmGlobal.realTimeData.userAnalog(currentChannel).userValue = (frmGlobal.realTimeData.userAnalog(currentChannel).cal - frmGlobal.engineData.analogChannelOffset(currentChannel).calValue) * frmGlobal.engineData.analogChannelScale(currentChannel).calValue
        Next
        ' The four frequency channels use only a scale, with no offset. For example, a cal of 100
        ' with a scale of 0.5 gives 50.
        For currentChannel = 0 To 3
            'do the same calibration for the frequencies
            frmGlobal.realTimeData.digitalInputFrequency(currentChannel).userValue = frmGlobal.realTimeData.digitalInputFrequency(currentChannel).cal * frmGlobal.engineData.frequencyChannelScale(currentChannel).calValue
        Next
    End Sub


    ''' <summary>
    ''' Derives bus voltage and board temperature from their raw values. It must be called after the
    ''' raw fields are filled in, which decodeRealTime does only for systemTemperature.raw.
    ''' </summary>
    Sub CalSystemData()
        'This calibrates some data that is not calibrated by EcuUnitsToAfr
        '66-67 should be 166/256 

        frmGlobal.realTimeData.systemBusVoltage.cal = CSng(frmGlobal.realTimeData.systemBusVoltage.raw * 5.0 / 1023)
        ' A linear map from raw counts. For example, a raw value of 500 gives 500*0.1501-49.89 =
        ' 25.16.
        frmGlobal.realTimeData.systemTemperature.cal = CSng((frmGlobal.realTimeData.systemTemperature.raw * 0.1501) - 49.89)
        ' A systemTempType of 0 converts the result with *9/5 + 32.2. For example, 25.16 becomes
        ' 77.488. Any other value leaves the linear result unchanged.
        If frmGlobal.engineData.systemTempType = 0 Then
            'we are using english, so convert
            frmGlobal.realTimeData.systemTemperature.cal = CSng(frmGlobal.realTimeData.systemTemperature.cal * 9 / 5 + 32.2)
        End If
    End Sub

    ''' <summary>
    ''' Requests the compensations page and copies 32 signed words into compFactors. Returns True
    ''' only when a reply of at least 68 bytes arrived. On any other outcome compFactors is left
    ''' unchanged.
    ''' </summary>
    Public Function ReadRealFactorsData() As Boolean
        ' Five bytes, indices 0 to 4.
        Dim msgToSend(4) As Byte
        Dim receiveBytes As Byte()
        Dim failed As Boolean = False
        ' A one-byte array stands in for the reply when Receive throws, so the length test below
        ' rejects it.
        Dim errorByteArray(0) As Byte

        ' construct msg to send
        msgToSend(0) = 80                  'P
        msgToSend(1) = 69                  'E
        ' The byte count and page number are request fields sent as given. The reply length is
        ' checked separately below.
        msgToSend(2) = 13                  'send 13 bytes
        ' Page 123 (0x7B) is requested, the page just below the &H7C page used by the table reads.
        msgToSend(3) = 123                 'compensations page 
        msgToSend(4) = 0                   'offset 0

        ' When offline nothing is sent and the function returns False.
        If ecuOnline Then
            ' The request is sent before blocking on the receive. Only one reply is read, so a
            ' stray earlier datagram in the receive buffer would be taken as this reply.
            sendingUdpClient.Send(msgToSend, msgToSend.Length)
            Try
                ' Receive blocks until a datagram arrives and updates myIpEndPoint with the
                ' sender's address.
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                ' Here failed means data was received. The name is inverted relative to its
                ' meaning.
                failed = True                           '  got data back 
            Catch
                receiveBytes = errorByteArray
                ' Any exception from the send/receive path inside the Try is swallowed and
                ' reported as a False result.
                failed = False
            End Try
            ' 68 = 4 header bytes + 32 words × 2 bytes, so index 67 is the last one read. A
            ' shorter reply is rejected rather than indexed out of range.
            If failed AndAlso receiveBytes.Length < 68 Then
                failed = False
            End If
            If failed Then
                ' Reply word k (0-based) sits at bytes 4+2k and 5+2k. For example,
                ' batteryVoltFuelComp is word 22, at bytes 48 and 49.
                compFactors.airTempFuelComp = SignedIntConversion(receiveBytes(4), receiveBytes(5))
                compFactors.waterTempFuelComp = SignedIntConversion(receiveBytes(6), receiveBytes(7))
                compFactors.crankingFuelComp = SignedIntConversion(receiveBytes(8), receiveBytes(9))
                compFactors.accelFuelComp = SignedIntConversion(receiveBytes(10), receiveBytes(11))
                compFactors.userFuelComp(0) = SignedIntConversion(receiveBytes(12), receiveBytes(13))
                compFactors.userFuelComp(1) = SignedIntConversion(receiveBytes(14), receiveBytes(15))
                compFactors.userFuelComp(2) = SignedIntConversion(receiveBytes(16), receiveBytes(17))
                compFactors.userFuelComp(3) = SignedIntConversion(receiveBytes(18), receiveBytes(19))
                compFactors.userFuelComp(4) = SignedIntConversion(receiveBytes(20), receiveBytes(21))
                compFactors.userFuelComp(5) = SignedIntConversion(receiveBytes(22), receiveBytes(23))
                compFactors.userFuelComp(6) = SignedIntConversion(receiveBytes(24), receiveBytes(25))
                compFactors.userFuelComp(7) = SignedIntConversion(receiveBytes(26), receiveBytes(27))
                compFactors.airTempIgnitionComp = SignedIntConversion(receiveBytes(28), receiveBytes(29))
                compFactors.waterTempIgnitionComp = SignedIntConversion(receiveBytes(30), receiveBytes(31))
                compFactors.userIgnitionComp(0) = SignedIntConversion(receiveBytes(32), receiveBytes(33))
                compFactors.userIgnitionComp(1) = SignedIntConversion(receiveBytes(34), receiveBytes(35))
                compFactors.userIgnitionComp(2) = SignedIntConversion(receiveBytes(36), receiveBytes(37))
                compFactors.userIgnitionComp(3) = SignedIntConversion(receiveBytes(38), receiveBytes(39))
                compFactors.userIgnitionComp(4) = SignedIntConversion(receiveBytes(40), receiveBytes(41))
                compFactors.userIgnitionComp(5) = SignedIntConversion(receiveBytes(42), receiveBytes(43))
                compFactors.userIgnitionComp(6) = SignedIntConversion(receiveBytes(44), receiveBytes(45))
                compFactors.userIgnitionComp(7) = SignedIntConversion(receiveBytes(46), receiveBytes(47))
                compFactors.batteryVoltFuelComp = SignedIntConversion(receiveBytes(48), receiveBytes(49))
                compFactors.fuelOpenTimeLookup = SignedIntConversion(receiveBytes(50), receiveBytes(51))
                compFactors.ignitionAngleLookup = SignedIntConversion(receiveBytes(52), receiveBytes(53))
                compFactors.barometerFuelComp = SignedIntConversion(receiveBytes(54), receiveBytes(55))
                compFactors.barometerIgnitionComp = SignedIntConversion(receiveBytes(56), receiveBytes(57))
                compFactors.lambdaStf = SignedIntConversion(receiveBytes(58), receiveBytes(59))
                compFactors.lambdaLtf = SignedIntConversion(receiveBytes(60), receiveBytes(61))
                compFactors.tcIgnitionComp = SignedIntConversion(receiveBytes(62), receiveBytes(63))
                ' In this reply the map compensations follow tcIgnitionComp directly at 64 and 66,
                ' with no four-byte gap as in the realtime packet.
                compFactors.mapFuelComp = SignedIntConversion(receiveBytes(64), receiveBytes(65))
                compFactors.mapIgnitionComp = SignedIntConversion(receiveBytes(66), receiveBytes(67))
            End If
        End If
        ' True only if the reply was received, long enough and decoded.
        Return failed
    End Function


    ''' <summary>
    ''' Expands the output status bytes into the nine Boolean entries of userOutput. Bit n of
    ''' output1Status drives userOutput(n) for n = 0 to 7, and bit 0 of output2Status drives
    ''' userOutput(8). For example, an output1Status of 5 (binary 101) sets outputs 0 and 2 and
    ''' clears the rest.
    ''' </summary>
    Sub DecodeUserOutputs()
        'All of this should actually be extracted from the appropiate "sends"
        Dim currentbit As Byte
        ' The mask for the current bit, from 1 up to 128.
        Dim bitvalue As Byte
        Dim bitset As Boolean
        'get the Iobyte1 bits
        For currentbit = 0 To 7
            'loop for each of the 8 bits
            bitvalue = CByte(2 ^ currentbit)              'get the bitvalue (1 2 4 8 16 etc...)
            ' The bit is set when masking leaves the mask unchanged. 2^currentbit is a Double, so
            ' CByte is needed under Option Strict. 2^7 = 128 still fits in a byte.
            bitset = (frmGlobal.realTimeData.output1Status And bitvalue) = bitvalue                 'get the 'bit'
            ' Both branches assign, so every entry 0 to 7 is overwritten on each call.
            If bitset Then
                'this output is Active
                frmGlobal.realTimeData.userOutput(currentbit) = True
            Else
                'this bit is clear
                frmGlobal.realTimeData.userOutput(currentbit) = False
            End If
        Next currentbit

        ' special case, only bit 0 of output2Status means anything
        bitset = ((frmGlobal.realTimeData.output2Status And 1) = 1)
        ' Only bit 0 of output2Status is tested. Its other bits do not affect userOutput.
        If bitset Then
            frmGlobal.realTimeData.userOutput(8) = True
        Else
            frmGlobal.realTimeData.userOutput(8) = False
        End If
    End Sub

    'Converts two bytes into a signed integer word
    Public Function SignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As Integer

        'test if the first byte is over 128 
        'get the value of the most significant bit

        Dim unsignedValue As UShort = CUShort((highByte * &H100) + lowByte)
        ' The combined word is 0 to 65535. For example, 0xFF,0xFE gives 65534.
        Dim returnValue As Short
        ' Values above 32767 have the sign bit set and are treated as two's complement negatives.
        If (unsignedValue > CInt(Short.MaxValue)) Then
            ' Subtracting 65536 maps them to the negative range. For example, 65534 becomes -2 and
            ' 32768 becomes -32768.
            returnValue = CShort(unsignedValue - (CInt(UShort.MaxValue) + 1))
        Else
            ' Values from 0 to 32767 keep their magnitude.
            returnValue = CShort(unsignedValue)
        End If
        ' The Short widens to the Integer return type. The result always lies between -32768 and
        ' 32767.
        Return returnValue
    End Function

    ''' <summary>
    ''' Reinterprets one byte as a signed 8-bit value. For example, 200 becomes 200-256 = -56, 255
    ''' becomes -1, and 127 stays 127.
    ''' </summary>
    Public Function SignedCharConversion(ByVal unsignedByte As Byte) As Short
        If unsignedByte > 127 Then
            Return CShort(unsignedByte - &H100)
        Else
            ' The byte widens implicitly to Short with no change in value.
            Return unsignedByte
        End If
    End Function

    ''' <summary>
    ''' Reads the desired-lambda table page and fills arrayData.desiredLambda with both raw bytes
    ''' and converted lambda values. Returns True only when a reply of exactly 654 bytes was
    ''' decoded. Otherwise the table is left unchanged.
    ''' </summary>
    Public Function ReadDesiredLambdaArray() As Boolean
        Dim msgToSend(4) As Byte
        Dim receiveBytes As Byte()
        Dim failed As Boolean = False
        ' The one-element fallback array always fails the exact-length test below.
        Dim errorByteArray(0) As Byte

        ' construct msg to send
        msgToSend(0) = 80                  'P
        msgToSend(1) = 69                  'E
        msgToSend(2) = 6                   'send 6 bytes
        ' Page &H7C is requested from offset zero.
        msgToSend(3) = &H7C                'DesiredLambda data page
        msgToSend(4) = 0                   'offset zero

        ' When offline nothing is sent and the result is False.
        If ecuOnline Then
            sendingUdpClient.Send(msgToSend, msgToSend.Length)

            ' Any exception from Receive is caught and replaced by the fallback array, so a lost
            ' reply reads as a wrong-length reply.
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)


            Catch
                receiveBytes = errorByteArray

            End Try
            ' Only an exact length is accepted. A longer or shorter reply is ignored completely,
            ' with no partial update.
            If receiveBytes.Length = 654 Then '4 + (loadPoints * (rpmPoints + 1))
                Dim i As Integer
                Dim j As Integer
                ' Both loops run from 0 to the stored point count inclusive, so each axis covers
                ' count+1 positions.
                For i = 0 To arrayData.loadPoints
                    For j = 0 To arrayData.rpmPoints
                        ' Table data starts after the 4-byte header and is laid out one load row
                        ' at a time, each row rpmPoints+1 bytes long. For example, with rpmPoints
                        ' of 15, cell (rpm 2, load 1) is byte 4 + 1*16 + 2 = 22. The arrays are
                        ' indexed (rpm, load).
                        arrayData.desiredLambda.raw(j, i) = receiveBytes(4 + (i * (arrayData.rpmPoints + 1)) + j)
                        ' Each cell is converted as soon as it is read, so raw and cal always come
                        ' from the same reply.
                        arrayData.desiredLambda.cal(j, i) = EcuUnitsToLambda(CShort(arrayData.desiredLambda.raw(j, i)), False)
                    Next
                Next
                ' Set only after every cell has been written.
                failed = True
            End If
        End If
        ' True means the table was decoded. False covers offline, receive errors and wrong
        ' lengths.
        Return failed
    End Function

    ''' <summary>
    ''' Reads a table page into arrayData.fuel, storing each raw byte and its EcuUnitsToFuelTime
    ''' value. It uses the same request shape, exact 654-byte length check and row-major layout as
    ''' ReadDesiredLambdaArray.
    ''' </summary>
    Public Function ReadFuelArray() As Boolean
        Dim msgToSend(4) As Byte
        Dim receiveBytes As Byte()
        Dim failed As Boolean = False
        ' As in the other readers, the one-byte fallback guarantees the length check rejects a
        ' failed receive.
        Dim errorByteArray(0) As Byte

        ' construct msg to send
        msgToSend(0) = 80                  'P
        msgToSend(1) = 69                  'E
        msgToSend(2) = 4                   'send 4 bytes
        ' It requests the same page number and offset as ReadDesiredLambdaArray. Only the
        ' byte-count field differs.
        msgToSend(3) = &H7C                'fuel data page
        msgToSend(4) = 0                   'offset zero

        ' Offline returns False without sending.
        If ecuOnline Then
            sendingUdpClient.Send(msgToSend, msgToSend.Length)

            ' Exceptions from Receive are swallowed and the fallback array is used instead.
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)


            Catch
                receiveBytes = errorByteArray

            End Try
            ' Anything but exactly 654 bytes leaves arrayData.fuel untouched.
            If receiveBytes.Length = 654 Then '4 + (loadPoints * (rpmPoints + 1))
                Dim i As Integer
                Dim j As Integer
                ' Inclusive bounds, as in the desired-lambda reader.
                For i = 0 To arrayData.loadPoints
                    For j = 0 To arrayData.rpmPoints
                        ' Byte offset 4 + load*(rpmPoints+1) + rpm, matching the desired-lambda
                        ' layout.
                        arrayData.fuel.raw(j, i) = receiveBytes(4 + (i * (arrayData.rpmPoints + 1)) + j)
                        ' The raw cell is narrowed to Byte before conversion, as
                        ' EcuUnitsToFuelTime is given a byte.
                        arrayData.fuel.cal(j, i) = EcuUnitsToFuelTime(CByte(arrayData.fuel.raw(j, i)))
                    Next
                Next
                ' Set only after the whole table has been filled.
                failed = True
            End If
        End If
        Return failed
    End Function

    ''' <summary>
    ''' Sends a seven-byte command whose last byte is the caller's flag, then returns whatever
    ''' CheckForOK reports for the reply. No local table is changed here.
    ''' </summary>
    Public Function ResetLambdaCorrectionArray(ByVal flag As Byte) As Boolean
        ' Seven bytes, indices 0 to 6.
        Dim msgToSend(6) As Byte
        Dim receiveBytes As Byte()
        Dim failed As Boolean = False
        Dim errorByteArray(0) As Byte

        ' construct msg to send
        msgToSend(0) = 80                  'P
        msgToSend(1) = 69                  'E
        ' Byte 2 carries the opcode here, where the read requests put a byte count.
        msgToSend(2) = 51                  'lambda reset opcode
        msgToSend(3) = &H7C
        msgToSend(4) = 0
        ' Together with the page and offset, this appears to be a one-byte payload length,
        ' followed by the flag byte itself.
        msgToSend(5) = 1
        msgToSend(6) = flag

        ' When offline the command is not sent and False is returned.
        If ecuOnline Then
            ' send data and wait for ack
            receiveBytes = SendUdpData(msgToSend, -1)
            ' The result depends entirely on CheckForOK's reading of the reply returned by
            ' SendUdpData.
            failed = CheckForOK(receiveBytes)

        End If
        ' False when offline. Otherwise the CheckForOK result.
        Return failed
    End Function

End Module
