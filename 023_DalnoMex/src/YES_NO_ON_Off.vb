''' <summary>
''' No and _Off are 0, so Yes and _On convert to 1.
''' </summary>
Public Enum YES_NO
    No
    Yes
End Enum

Public Enum ON_OFF
    _Off
    _On
End Enum
