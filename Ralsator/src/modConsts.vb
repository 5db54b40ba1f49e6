''' <summary>
''' Constants, enums and card structures of the Ralsator tables (imported as Ralsator.modConsts).
''' Relays, Analog_Outputs and AnalogSensorsCodes follow the same numbering as Controller406Tables's modConsts;
''' LevelControl and SIDE_VENT are DalnoMex's.
''' </summary>
Public Module modConsts

    Public Const MAX_NOF_WEIGHTS512 As Integer = 512

    ''' <summary>Pressure unit codes of the controller's setup (Setup.PressUnitSetup).</summary>
    Public Enum enumPressureUnits As Byte
        PSI
        Inwc
        cmH2O
        bar
        kPA
        mbar
    End Enum

    Public Enum AnalogSensorsCodes
        None
        Temperature1
        Temperature2
        Temperature3
        Temperature4
        Temperature5
        Temperature6
        Temperature7
        Temperature8
        Temperature9
        Temperature10
        Temperature11
        Temperature12
        Temperature13
        Temperature14
        Temperature15
        Temperature16
        Temperature17
        Temperature18
        HumidityIn
        HumidityOut
        CircuitBreaker
        VentPosition1
        VentPosition2
    End Enum

    ''' <summary>Digital input functions (as Controller405Tables's modConsts); the names build the language keys.</summary>
    Public Enum DigitalSensorsCodes
        None = 0
        WaterMeter1
        WaterMeter2
        WaterMeter3
        WaterMeter4
        CoolPadWaterMeter
        FoggerWaterMeter
        FeedCount1
        FeedCount2
        FeedCount3
        FeedCount4
        Auger1
        Auger2
        Auger3
        Auger4
        AuxAlarm1
        AuxAlarm2
        AuxAlarm3
        AuxAlarm4
        LowWaterPressure
        NOF_DIGITAL_SENSORS
    End Enum

    ''' <summary>NONE is 0; the outputs follow from 1 (VARIABLE_SPEED_1).</summary>
    Public Enum Analog_Outputs
        NONE
        VARIABLE_SPEED_1
        VARIABLE_SPEED_2
        VARIABLE_SPEED_3
        VARIABLE_SPEED_4
        LIGHT_DIMMER_1
        LIGHT_DIMMER_2
        LIGHT_DIMMER_3
        LIGHT_DIMMER_4
        VARIABLE_STIR_FAN_1
        VARIABLE_STIR_FAN_2
        VARIABLE_STIR_FAN_3
        VARIABLE_STIR_FAN_4
        VARIABLE_HEAT_1
        VARIABLE_HEAT_2
        VARIABLE_HEAT_3
        VARIABLE_HEAT_4
        VARIABLE_HEAT_5
        VARIABLE_HEAT_6
        VARIABLE_HEAT_7
        VARIABLE_HEAT_8
    End Enum

    ''' <summary>
    ''' Relay functions, numbered implicitly up to AS_RELAY_1 (183). Older firmware (relay id
    ''' shift, TempTimerSettings) numbers FOGGER to FILTER_SHAKER_OUT 8 lower, so CO2_FOR_HEAT is
    ''' FILTER_SHAKER_OUT + 8. Tunnel fans before TUN_FAN_SERIAL_MODE have a two-bit field in the
    ''' 32-bit level mode word, that is TUN_FAN1 to TUN_FAN16.
    ''' </summary>
    Public Enum Relays As Short
        NONE
        HEAT1
        HEAT2
        HEAT3
        HEAT4
        HEAT5
        HEAT6
        HEAT7
        HEAT8
        HEAT9
        HEAT10
        HEAT11
        HEAT12
        HEAT13
        HEAT14
        HEAT15
        HEAT16
        RADIANT1LOW
        RADIANT1HIGH
        RADIANT1IGNITION
        RADIANT2LOW
        RADIANT2HIGH
        RADIANT2IGNITION
        RADIANT3LOW
        RADIANT3HIGH
        RADIANT3IGNITION
        RADIANT4LOW
        RADIANT4HIGH
        RADIANT4IGNITION
        RADIANT5LOW
        RADIANT5HIGH
        RADIANT5IGNITION
        RADIANT6LOW
        RADIANT6HIGH
        RADIANT6IGNITION
        RADIANT7LOW
        RADIANT7HIGH
        RADIANT7IGNITION
        RADIANT8LOW
        RADIANT8HIGH
        RADIANT8IGNITION
        RADIANT9LOW
        RADIANT9HIGH
        RADIANT9IGNITION
        RADIANT10LOW
        RADIANT10HIGH
        RADIANT10IGNITION
        RADIANT11LOW
        RADIANT11HIGH
        RADIANT11IGNITION
        RADIANT12LOW
        RADIANT12HIGH
        RADIANT12IGNITION
        RADIANT13LOW
        RADIANT13HIGH
        RADIANT13IGNITION
        RADIANT14LOW
        RADIANT14HIGH
        RADIANT14IGNITION
        RADIANT15LOW
        RADIANT15HIGH
        RADIANT15IGNITION
        RADIANT16LOW
        RADIANT16HIGH
        RADIANT16IGNITION
        TUN_FAN1
        TUN_FAN2
        TUN_FAN3
        TUN_FAN4
        TUN_FAN5
        TUN_FAN6
        TUN_FAN7
        TUN_FAN8
        TUN_FAN9
        TUN_FAN10
        TUN_FAN11
        TUN_FAN12
        TUN_FAN13
        TUN_FAN14
        TUN_FAN15
        TUN_FAN16
        TUN_FAN17
        TUN_FAN18
        TUN_FAN19
        TUN_FAN20
        EXH_FAN1
        EXH_FAN2
        EXH_FAN3
        EXH_FAN4
        EXH_FAN5
        EXH_FAN6
        EXH_FAN7
        EXH_FAN8
        EXH_FAN9
        EXH_FAN10
        STIRFAN1
        STIRFAN2
        STIRFAN3
        STIRFAN4
        STIRFAN5
        STIRFAN6
        STIRFAN7
        STIRFAN8
        STIRFAN9
        STIRFAN10
        STIRFAN11
        STIRFAN12
        STIRFAN13
        STIRFAN14
        STIRFAN15
        COOL1
        COOL2
        COOL3
        COOL4
        COOL_PAD1
        COOL_PAD2
        COOL_PAD3
        COOL_PAD4
        FOGGER1
        FOGGER2
        FOGGER3
        FOGGER4
        CURT1_Op
        CURT1_Cl
        CURT2_Op
        CURT2_Cl
        CURT3_Op
        CURT3_CL
        CURT4_OP
        CURT4_CL
        EXT_SYS1
        EXT_SYS2
        EXT_SYS3
        EXT_SYS4
        TUNNEL_OP
        TUNNEL_CL
        INLET_OP
        INLET_CL
        INLET_OP_2
        INLET_CL_2
        WATER1
        WATER2
        WATER3
        WATER4
        FEED1
        FEED2
        FEED3
        FEED4
        LIGHT1
        LIGHT2
        LIGHT3
        LIGHT4
        AUGER1
        AUGER2
        AUGER3
        AUGER4
        FEEDER_WIN_OP
        FEEDER_WIN_CL
        FEED_LINE_UP
        FEED_LINE_DN
        DRINK_LINE_UP
        DRINK_LINE_DN
        ALARM
        WATER_MAIN
        WATER_BYPASS
        WATER_LINE1
        WATER_LINE2
        WATER_LINE3
        WATER_LINE4
        WATER_LINE5
        WATER_LINE6
        WATER_LINE7
        WATER_LINE8
        WATER_LINE9
        WATER_LINE10
        VENT_SPEED
        ATTIC_OP
        ATTIC_CL
        FAIL_SAFE
        WATER_ON_DEMAND1
        WATER_ON_DEMAND2
        WATER_ON_DEMAND3
        WATER_ON_DEMAND4
        AS_RELAY_1
        AS_RELAY_40 = 222
        AS_RELAY_80 = 262
        FILTER_SHAKER_OUT = 272
        CO2_FOR_HEAT = 280
        EXT_FAN_DRY_FLOOR_LOW = 281
        FOGGER = FOGGER1
        TUN_FAN_SERIAL_MODE = TUN_FAN17
    End Enum

    ''' <summary>Index into the card status list of PCI_Info, in the order it is built.</summary>
    Public Enum CARDS_NAMES
        ANALOG_INPUT_CARD_1
        ANALOG_INPUT_CARD_2
        DIGITAL_INPUT_CARD
        ANALOG_OUTPUT_CARD
        LOW_CURRENT_CARD
        POWER_SUPPLY_CARD
        ALARM_CARD
        EXTENSION_CARD
    End Enum

    Public Enum CARD_STATUS As Byte
        NOT_EXIST
        EXIST
    End Enum

    ''' <summary>A card's slot number on the LBus; 0 when the card is absent.</summary>
    Public Enum CARD_POSITION_IN_SLOT As Byte
        Card_Not_Exist
        First_Slot
        Second_Slot
        Third_Slot
        Fourth_Slot
        Fifth_Slot
        Sixth_Slot
        Seventh_slot
        Eighth_Slot
    End Enum

    ''' <summary>
    ''' Scale channel functions (ScaleLayout); the names build the combo language keys. Types above
    ''' EWES are silo scales (ScaleLayout, cTable_ScaleCalibration).
    ''' </summary>
    Public Enum Installed_Scales
        NONE
        BIRDS
        EWES
        FEED_BIN_1
        FEED_BIN_2
        FEED_BIN_3
        FEED_BIN_4
    End Enum

    ''' <summary>Feed silo status byte of the hot keys; the names are the language keys.</summary>
    Public Enum SiloStatusHk As Byte
        SiloIdle
        SiloFilling
        SiloFeeding
        SiloAlarm
    End Enum

    ''' <summary>Relay cards of one type: a location, status and connected flag per card.</summary>
    Public Structure Relay_Card_Info
        Public type As SWITCHED_CARD_TYPE
        Public count As Integer
        Public card_location() As Byte
        Public status() As CARD_STATUS
        Public relay_card_conected() As Boolean
    End Structure

    ''' <summary>Cards on the local bus (one byte each, the slot number or 0).</summary>
    Public Structure PCI_LBus
        <VBFixedArray(1)> Public RAIC11() As Byte
        Public RAOC8 As Byte
        Public RDIC8 As Byte
        Public RLCC4 As Byte
        Public RALC2 As Byte
        Public RPS As Byte
        Public BUS As Byte
    End Structure

    ''' <summary>Relay cards on the internal bus: type in bits 0-2, connected flag in bit 7.</summary>
    Public Structure PCI_IBus
        <VBFixedArray(15)> Public Relays_Cards() As Byte
        Public Extension_Card As Byte
        Public Emergency_1 As Byte
        Public Emergency_2 As Byte
    End Structure

    ''' <summary>The controller's card layout; call init before use.</summary>
    Public Structure PCI
        Public LBus As PCI_LBus
        Public IBus As PCI_IBus
        Public Sub init(ByVal version As Integer)
            ReDim LBus.RAIC11(1)
            ReDim IBus.Relays_Cards(15)
        End Sub
    End Structure
End Module
