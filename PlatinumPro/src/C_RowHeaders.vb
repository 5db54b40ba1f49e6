''' <summary>
''' Grid columns of the curtain status table (HK_CurtainsBase): row name, target, position and
''' step number, in the order PrepareGridForDisplay titles them.
''' </summary>
Public Enum RowHeaders
    ParamName = 0
    param_value = 1
    data_value = 2
    param_default = 3
End Enum
