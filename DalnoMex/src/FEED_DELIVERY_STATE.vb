''' <summary>
''' Byte feed delivery states numbered from Idle 0 to Done 6 in declared order. The later names are
''' aliases of those values, so testing either name gives the same result.
''' </summary>
Public Enum FEED_DELIVERY_STATE As Byte
    [Idle]
    [PreEmptyingInterHopper]
    [EmptyingInterHopper]
    [PostEmptyingInterHopper]
    [DeliveringLastBatch]
    [InsertingFeedGap]
    [Done]
    ' Names the PlatinumPro feed scale hot key uses.
    FEED_ISIDLE = Idle
    FEED_ISWAITING_FOR_PERMISSIVES = PreEmptyingInterHopper
    FEED_ISWAITING_FOR_STOP_1_PER_SILO = PostEmptyingInterHopper
    FEED_IS_DISABLED = Done
    FEED_INTER_HOPPER_EMPTYING = EmptyingInterHopper
    FEED_DELIVERY_LAST_BATCH_IS_RUNNING = DeliveringLastBatch
    WAITING_FOR_FEED_INSERTING_FEED_GAP = InsertingFeedGap
End Enum
