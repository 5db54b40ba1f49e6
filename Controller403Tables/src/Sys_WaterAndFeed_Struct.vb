Public Class Sys_WaterAndFeed_Struct
    Public FeedCycle As Byte
    Public FeedDays As Byte
    Public FeedWeek As Byte

    Public WaterFrom() As Single
    Public WaterTo() As Single

    Public Sub New()
        Init()
    End Sub

    Public Sub Init()
        ' New runs this; ReDim (1) allocates two entries, indexes 0 and 1.
        ReDim WaterFrom(1)
        ReDim WaterTo(1)
    End Sub

End Class
