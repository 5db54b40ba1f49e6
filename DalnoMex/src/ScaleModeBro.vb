''' <summary>
''' Byte-backed with explicit values 0 to 5.
''' </summary>
Public Enum ScaleModeBro As Byte
    Auto = 0
    Custom = 1
    Cobb500 = 2
    Cobb700 = 3
    Ross308 = 4
    Ross708 = 5
    ' Names the PlatinumPro tables use.
    Calibration = 6
    ' Names the PlatinumPro broiler weight tables use; the two weight-subtraction modes follow the curves.
    Full_Auto = Auto
    Weight_Subtraction_Add = 6
    Weight_Subtraction_Add_Chick = 7
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    None = 8
End Enum
