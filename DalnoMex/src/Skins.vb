''' <summary>
''' VELVONO_SKIN is 0 but SkinFolders.Velvono is 1, so converting between them needs an offset
''' of one.
''' </summary>
Public Enum SKINS As Byte
    VELVONO_SKIN = 0
    JALBERA_SKIN = 1
End Enum

Public Enum VentMode As Byte
    PRECISION = 0
    STANDARD = 1
    ' The menu file's mode letters (014 clsControllerMenu).
    P = PRECISION
    S = STANDARD
    ' Mode of a controller run from another one (019 Digitals).
    Slave = 2
    ' Further vent modes of the Ralsator (019) controllers, in the order the tables name them.
    Classic_Mechanic
    NDF_Advanced
    PITCH
    Volume
    RVT_1C
    PRP
    Negative
    PlatinumMode
    Inhouse
    OutHouse
    PRIMARY = PITCH
    ' Names the PlatinumPro (017) tables use.
    Old = STANDARD
    [NEW] = PRECISION
    VentModeStaticPressure = PRECISION
    Heater_off = PRECISION
    PositiveOnly = STANDARD
    ' Names of the Platinum Pro tables (017).
    Winter = 13
    ' Natural ventilation of the Platinum Pro curtain hot key (017).
    Natural_Ventilation = 14
    ' Names the PlatinumPro (017) tables use.
    Tunnel = 13
    ' Names the Platinum controller class (025 cControl_PlatinumPro) uses.
    Pressure = PRECISION
    ' Name the 4.09 analog output table (003) uses for the mode without precision outputs.
    Heat = STANDARD
End Enum
