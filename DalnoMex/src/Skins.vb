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
    ' The menu file's mode letters (SolnoLio clsControllerMenu).
    P = PRECISION
    S = STANDARD
    ' Mode of a controller run from another one (Ralsator Digitals).
    Slave = 2
    ' Further vent modes of the Ralsator controllers, in the order the tables name them.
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
    ' Names the PlatinumPro tables use.
    Old = STANDARD
    [NEW] = PRECISION
    VentModeStaticPressure = PRECISION
    Heater_off = PRECISION
    PositiveOnly = STANDARD
    ' Names of the Platinum Pro tables (PlatinumPro).
    Winter = 13
    ' Natural ventilation of the Platinum Pro curtain hot key (PlatinumPro).
    Natural_Ventilation = 14
    ' Names the PlatinumPro tables use.
    Tunnel = 13
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    Pressure = PRECISION
    ' Name the 4.09 analog output table (Controller409Tables) uses for the mode without precision outputs.
    Heat = STANDARD
End Enum
