''' <summary>
''' No and _Off are 0, so Yes and _On convert to 1.
''' </summary>
Public Enum YES_NO
    No
    Yes
    ' Names the PlatinumPro tables use.
    AUTO = 2
    ' Names of the Platinum Pro tables (PlatinumPro).
    NO_ = No
    YES_ = Yes
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    ZoneDevice = 3
End Enum

Public Enum ON_OFF
    _Off
    _On
    ' Names of the Platinum Pro tables (PlatinumPro).
    OFF = _Off
    [ON] = _On
End Enum
