Public Structure Sys_WaterAndFeed_Struct
    Dim FeedCycle As Byte
    Dim FeedDays As Byte
    Dim FeedWeek As Byte

    Dim WaterFrom() As Single
    Dim WaterTo() As Single

    Public Sub Init()
        ' Arrays stay Nothing until Init runs; ReDim (1) allocates two entries, indexes 0 and
        ' 1.
        ReDim WaterFrom(1)
        ReDim WaterTo(1)
    End Sub

End Structure
