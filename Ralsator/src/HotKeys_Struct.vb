''' <summary>
''' Fixed layout of hot key values: levels, silo status and weights, curtain pairs, alarm and
''' temperature limits, humidity, minimum vent and bird counts, stored as bytes, shorts and unsigned
''' shorts.
''' </summary>
Structure HotKeys_Struct
    '  --------------- part A --------buf2(56,2)
    ' buf2(0,0)
    Dim Pre_Min_Level As Byte
    Dim Pre_Max_Level As Byte
    <VBFixedArray(1)> Dim Silo_Status() As Byte
    <VBFixedArray(6, 1)> Dim Curtain(,) As Byte ' up to 7 curtains
    Dim Low_Alarm As Short
    Dim High_Alarm As Short
    Dim Pre_Heat_Temp As Short
    Dim Pre_Tunnel_Temp As Short
    Dim Std_Tunnel_Temp_On As Short '
    Dim Std_Tunnel_Temp_Off As Short
    Dim Std_natural_Temp_On As Short
    Dim Std_natural_Temp_Off As Short
    Dim Std_Target_Humidity As Short
    <VBFixedArray(3)> Dim Brood_Temp() As Short ' S 11-14
    <VBFixedArray(3)> Dim MinVent() As Short
    <VBFixedArray(1)> Dim Bird_Ref() As UShort
    <VBFixedArray(2)> Dim Bird_Average() As UShort
    <VBFixedArray(2)> Dim Bird_Last() As UShort
    <VBFixedArray(2)> Dim Bird_Count() As UShort
    <VBFixedArray(1)> Dim Silo_A2D() As UShort
    <VBFixedArray(1)> Dim Silo_Zero() As UShort
    <VBFixedArray(1)> Dim Silo_Weight() As UShort

    ''' <summary>
    ''' The VBFixedArray attributes only describe sizes, and the arrays stay Nothing until this
    ''' runs. ReDim takes upper bounds, so Curtain becomes 7 by 2 and Bird_Average gets 3 elements,
    ''' matching the attributes.
    ''' </summary>
    Public Sub Initialize()
        ReDim Silo_Status(1)
        ReDim Curtain(7 - 1, 1)
        ReDim Brood_Temp(4 - 1)
        ReDim MinVent(4 - 1)
        ReDim Bird_Ref(1)
        ReDim Bird_Average(2)
        ReDim Bird_Last(2)
        ReDim Bird_Count(2)
        ReDim Silo_A2D(1)
        ReDim Silo_Zero(1)
        ReDim Silo_Weight(1)
    End Sub

End Structure
