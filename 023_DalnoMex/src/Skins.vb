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
End Enum
