''' <summary>
''' Byte device kinds numbered from DT_GeneralStatus 0 up to DT_DigitalDevice_FeederOut 27, each
''' taking its place in the list. The members marked obsoleted still hold slots 22 and 23. Removing
''' or inserting a member would shift every later value, so new kinds go at the end, as FeederOut
''' does.
''' </summary>
Public Enum MDT_DeviceType As Byte
    DT_GeneralStatus
    DT_AnalogSensor
    DT_DigitalDevice_Heaters
    DT_DigitalDevice_Radiant_Low
    DT_DigitalDevice_Radiant_High   'x50 t20
    DT_DigitalDevice_Tunnel_Fans
    DT_DigitalDevice_Exh_Fans
    DT_DigitalDevice_Stir_Fans
    DT_DigitalDevice_Cooling
    DT_DigitalDevice_Cooling_Pad
    DT_DigitalDevice_Foggers
    DT_DigitalDevice_Water
    DT_DigitalDevice_Feeding
    DT_DigitalDevice_Extra_System
    DT_DigitalDevice_Auger
    DT_DigitalDevice_Water_Main
    DT_DigitalDevice_Water_Bypass
    DT_DigitalDevice_Water_Line
    DT_DigitalDevice_Water_On_Demand   'x50 water zones t21
    DT_DigitalDevice_Light
    DT_AnalogDevice_Tunnel_Curtain_Position
    DT_AnalogDevice_Curtain_Position
    DT_AnalogDevice_Air_Vent_Position   '*** obsoleted
    DT_AnalogDevice_Attic     '*** obsoleted
    DT_AnalogDevice_ZoneInlet
    DT_AnalogDevice_LightDimmer
    DT_Graph
    DT_DigitalDevice_FeederOut
End Enum

''' <summary>
''' Byte unit kinds, positional from UT_Temperature 0 to UT_OnOff 11; reordering them changes their
''' stored values.
''' </summary>
Public Enum MDT_UnitTypes As Byte
    UT_Temperature
    UT_Weight
    UT_Pressure
    UT_Length
    UT_Capacity
    UT_Number
    UT_Text
    UT_Date
    UT_Time
    UT_DateTime
    UT_Percent
    UT_OnOff
End Enum
