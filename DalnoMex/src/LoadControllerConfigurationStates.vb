''' <summary>
''' Integer configuration load states numbered from IDLE 0 to DONE 5.
''' </summary>
Public Enum LoadControllerConfigurationStates As Integer
    [IDLE] = 0
    LOAD_HARDWARE_SETUP
    [LOAD_DEVICES_GROUPS_DEFINITION]
    LOAD_DEVICE_MAP
    [LOAD_INSTALL]
    [DONE]
End Enum
