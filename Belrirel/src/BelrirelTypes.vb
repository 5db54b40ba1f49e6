''' <summary>
''' Command IDs of the scale tables (Scale.vb); each name carries its number.
''' </summary>
Public Enum CommandDictionary As Short
    Table_52_Scale_Layout = 52
    Table_133_Scale_Settings = 133
    Table_136_Scale_Times = 136
End Enum

''' <summary>
''' Command ID of the CO2 treatment table (Menu_1_10P). The number is not in the code: 46 is a
''' choice (README), free among the Platinum Pro (PlatinumPro) tables' commands; Belrirel's NaturalCurtains reads 46 too.
''' </summary>
Public Enum CmdTable As Short
    CO2Treatment = 46
End Enum

''' <summary>
''' Scale layout codes (ScaleLayout, one per scale, the PPE_Scale_Combo index): 1 and 2 are the
''' feed bin scales; 3 and 4 are the fine-resolution bird scales (ScaleCalibration).
''' </summary>
Public Enum ScaleType As Byte
    NONE = 0
    Feed_Bin_Scale = 1
    Actual_Feed_Bin_Scale = 2
End Enum

''' <summary>
''' Device code of a plug and play analog input slot; NONE (0) is an empty slot.
''' </summary>
Public Enum DevType As Byte
    NONE = 0
End Enum

''' <summary>
''' Analog output function codes (PPE_Install_Analog_Out_Combo0 to 26) that open a curtain: the
''' last twelve, one per curtain, in curtain order.
''' </summary>
Public Enum AnalogOutputType As Byte
    CurtainOpen1 = 15
    CurtainOpen12 = 26
End Enum
