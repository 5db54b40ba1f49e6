''' <summary>
''' Relay codes of the 4.09 controllers. Codes 0 to 135 index the temperature timer table (the
''' 4.05/4.06 layout under the 4.09 names); TempDefinition names the temperature definition
''' groups from these ranges and takes the device number from the member name.
''' </summary>
Public Module modConsts
    Public Enum Relays As Short
        NONE = 0

        ' Heaters (1 to 16)
        HEATER_1_PHASE_1
        HEATER_2_PHASE_1
        HEATER_3_PHASE_1
        HEATER_4_PHASE_1
        HEATER_5_PHASE_1
        HEATER_6_PHASE_1
        HEATER_7_PHASE_1
        HEATER_8_PHASE_1
        HEATER_9_PHASE_1
        HEATER_10_PHASE_1
        HEATER_11_PHASE_1
        HEATER_12_PHASE_1
        HEATER_13_PHASE_1
        HEATER_14_PHASE_1
        HEATER_15_PHASE_1
        HEATER_16_PHASE_1

        ' Radiant heaters (17 to 64)
        H_RAD_1_PHASE_1
        H_RAD_2_PHASE_1
        H_RAD_3_PHASE_1
        H_RAD_4_PHASE_1
        H_RAD_5_PHASE_1
        H_RAD_6_PHASE_1
        H_RAD_7_PHASE_1
        H_RAD_8_PHASE_1
        H_RAD_9_PHASE_1
        H_RAD_10_PHASE_1
        H_RAD_11_PHASE_1
        H_RAD_12_PHASE_1
        H_RAD_13_PHASE_1
        H_RAD_14_PHASE_1
        H_RAD_15_PHASE_1
        H_RAD_16_PHASE_1
        H_RAD_17_PHASE_1
        H_RAD_18_PHASE_1
        H_RAD_19_PHASE_1
        H_RAD_20_PHASE_1
        H_RAD_21_PHASE_1
        H_RAD_22_PHASE_1
        H_RAD_23_PHASE_1
        H_RAD_24_PHASE_1
        H_RAD_25_PHASE_1
        H_RAD_26_PHASE_1
        H_RAD_27_PHASE_1
        H_RAD_28_PHASE_1
        H_RAD_29_PHASE_1
        H_RAD_30_PHASE_1
        H_RAD_31_PHASE_1
        H_RAD_32_PHASE_1
        H_RAD_33_PHASE_1
        H_RAD_34_PHASE_1
        H_RAD_35_PHASE_1
        H_RAD_36_PHASE_1
        H_RAD_37_PHASE_1
        H_RAD_38_PHASE_1
        H_RAD_39_PHASE_1
        H_RAD_40_PHASE_1
        H_RAD_41_PHASE_1
        H_RAD_42_PHASE_1
        H_RAD_43_PHASE_1
        H_RAD_44_PHASE_1
        H_RAD_45_PHASE_1
        H_RAD_46_PHASE_1
        H_RAD_47_PHASE_1
        H_RAD_48_PHASE_1

        ' Tunnel fans (65 to 84)
        TUNNEL_1
        TUNNEL_2
        TUNNEL_3
        TUNNEL_4
        TUNNEL_5
        TUNNEL_6
        TUNNEL_7
        TUNNEL_8
        TUNNEL_9
        TUNNEL_10
        TUNNEL_11
        TUNNEL_12
        TUNNEL_13
        TUNNEL_14
        TUNNEL_15
        TUNNEL_16
        TUNNEL_17
        TUNNEL_18
        TUNNEL_19
        TUNNEL_20_PHASE_1

        ' Exhaust fans (85 to 94)
        EXHAUST_1
        EXHAUST_2
        EXHAUST_3
        EXHAUST_4
        EXHAUST_5
        EXHAUST_6
        EXHAUST_7
        EXHAUST_8
        EXHAUST_9
        EXHAUST_10

        ' Stir fans (95 to 109)
        STIR_1
        STIR_2
        STIR_3
        STIR_4
        STIR_5
        STIR_6
        STIR_7
        STIR_8
        STIR_9
        STIR_10
        STIR_11
        STIR_12
        STIR_13
        STIR_14
        STIR_15_PHASE_1

        ' Cool (110 to 113)
        COOL_1
        COOL_2
        COOL_3
        COOL_4_Phase_1

        ' Cooling pads (114 to 117)
        PAD_1
        PAD_2
        PAD_3
        PAD_4

        ' Foggers (118 to 121)
        FOGGER_1
        FOGGER_2
        FOGGER_3
        FOGGER_4_PHASE_1

        ' Curtains (122 to 129)
        CURTAIN_1
        CURTAIN_2
        CURTAIN_3
        CURTAIN_4
        CURTAIN_5
        CURTAIN_6
        CURTAIN_7
        CURTAIN_8

        ' External systems (130 to 133)
        ETH_RELAY_1
        ETH_RELAY_2
        ETH_RELAY_3
        ETH_RELAY_4

        ' Tunnel inlet (134, 135): the last entries of the temperature timer table
        TUNNEL_OP
        TUNNEL_CL

        ' From 136 on, in the 4.05/4.06 order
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

        ' 4.09 devices (156 on)
        VENTILATION_A
        Aux4_Temp
        NE_4_7M3_H_AIR_INLET
        NW_4_7M3_H_AIR_INLET
        EGG_ROOM
        GROWTH_SENS_59
        GROWTH_SENS_60

        ' Not real relays: the curve entries keep the 4.06 codes the TempTimerSettings base tests.
        ATTIC = 263
        OUTSIDE = 264
        _3RD_BROOD = 265
        _2ND_BROOD = 266
        _1ST_BROOD = 267
        FULL_HOUSE = 268
        NATURAL = 269
        TUNNEL = 270
        SET_TEMPERATURE = 271

        ' Other names the 4.09 tables use, after the real members so ToString keeps the names above.
        HEATER_1 = HEATER_1_PHASE_1
        PH2_NIGTH = H_RAD_48_PHASE_1
        TUN_FAN1 = TUNNEL_1
        TUN_FAN10 = TUNNEL_10
        TUN_FAN20 = TUNNEL_20_PHASE_1
        EXH_FAN1 = EXHAUST_1
        EXH_FAN10 = EXHAUST_10
    End Enum

    ''' <summary>
    ''' Analog output functions of the 4.09 controllers in the 4.06 order; the names build the
    ''' PP_AnalogOutput language keys. Outputs after FINAL_VENT are offered in precision mode only.
    ''' </summary>
    Public Enum Analog_Outputs
        NONE
        VARIABLE_SPEED_1
        VARIABLE_SPEED_2
        VARIABLE_SPEED_3
        VARIABLE_SPEED_4
        ADDITIONAL_VARIABLE_1
        ADDITIONAL_VARIABLE_2
        ADDITIONAL_VARIABLE_3
        ADDITIONAL_VARIABLE_4
        ADDITIONAL_VARIABLE_5
        LIGHT_DIMMER_1
        LIGHT_DIMMER_2
        LIGHT_DIMMER_3
        LIGHT_DIMMER_4
        VARIABLE_STIR_FAN_1
        VARIABLE_STIR_FAN_2
        VARIABLE_STIR_FAN_3
        VARIABLE_STIR_FAN_4
        VARIABLE_COOL_PAD_1
        VARIABLE_HEAT_1
        VARIABLE_HEAT_2
        VARIABLE_HEAT_3
        VARIABLE_HEAT_4
        VARIABLE_HEAT_5
        VARIABLE_HEAT_6
        VARIABLE_HEAT_7
        VARIABLE_HEAT_8
        FINAL_VENT
        DERATE
    End Enum
End Module
