''' <summary>
''' Log category values, numbered 0 through 10 in the order they are declared.
''' </summary>
Public Enum Loggers_Type
    APPLICATION_MODULS
    LogEfficiency
    LogCollect
    LogControllerMng
    LogNetwork
    LogSearch
    LogMainScreen
    COMMUNICATION_MODULS
    LogTrasWithControlllerRcv
    LogTrasWithControlllerTrns
    LogModemSync
End Enum
