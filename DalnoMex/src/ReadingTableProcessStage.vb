''' <summary>
''' Integer table read stages numbered 0 to 3 in declared order.
''' </summary>
Public Enum ReadingTableProcessStage As Integer
    READING_DATA
    TRANSMITING_DATA
    READING_SET_POINT_DATA
    TRANSMITING_SET_POINT_DATA
End Enum
