''' <summary>
''' Byte production types: PP_BROILER 0 and PP_BREEDER 1, then Platinum_Plus 2, Platinum_RACE 3 and
''' Egg_Room 4.
''' </summary>
Public Enum PP_ProductionType As Byte
    PP_BROILER = 0
    PP_BREEDER
    ' Production types of the 4.08 controllers (Controller408Tables).
    Platinum_Plus
    Platinum_RACE
    Egg_Room
End Enum

''' <summary>
''' Byte controller models that start at 1, so 0 names none. The precision set runs 1 to 7, the
''' standard set 8 to 14, and the rest 15 to 22.
''' </summary>
Public Enum PLATINUM_TYPES As Byte
    PP_BROILER_PRECISION = 1
    PP_BREEDER_PRECISION
    PP_AC2000_3G_PRECISION
    PP_PRO_BROILER_PRECISION
    PP_PRO_TOUCH_PRECISION
    PP_PIGS_PRECISION
    PP_LAYERS_PRECISION

    PP_BROILER_STANDARD
    PP_BREEDER_STANDARD
    PP_AC2000_3G_STANDARD
    PP_PRO_BROILER_STANDARD
    PP_PRO_TOUCH_STANDARD
    PP_PRO_BREEDER_STANDARD
    PP_PIGS_STANDARD

    PP_PRO_LAYER_PRECISION
    PP_PRO_BREEDER_PRECISION
    PP_PRO_PIGS_PRECISION
    PP_LAYERS_STANDARD
    PP_PRO_LAYERS_STANDARD
    PP_PRO_PIGS_STANDARD
    PP_AC2000_3G_PIGS
    PP_AC2000_3G_LAYER
End Enum
