''' <summary>
''' Groups an attic value with two-element Single arrays for low and high temperature and alarm,
''' plus a three-element Banb array; Initialize allocates these arrays, which start unallocated.
''' </summary>
Friend Structure StaticPressure_Struct
    Dim attic As Single
    <VBFixedArray(1)> Dim Low_Temp() As Single
    <VBFixedArray(1)> Dim High_Temp() As Single
    <VBFixedArray(1)> Dim Low_Alarm() As Single
    <VBFixedArray(1)> Dim High_Alarm() As Single
    <VBFixedArray(2)> Dim Banb() As Single

    Public Sub Initialize()
        ReDim Low_Temp(1)
        ReDim High_Temp(1)
        ReDim Low_Alarm(1)
        ReDim High_Alarm(1)
        ReDim Banb(2)
    End Sub
End Structure
