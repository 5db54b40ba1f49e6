''' <summary>
''' Implicit Byte values from Idle = 0 to Done = 6, in listed order.
''' </summary>
Public Enum FEED_DELIVERY_STATE As Byte
    [Idle]
    [PreEmptyingInterHopper]
    [EmptyingInterHopper]
    [PostEmptyingInterHopper]
    [DeliveringLastBatch]
    [InsertingFeedGap]
    [Done]
End Enum
