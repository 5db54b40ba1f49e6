''' <summary>
''' Record with two-element Time, Hum and Temp arrays plus on and off seconds; Initialize sizes the
''' arrays before use.
''' </summary>
Structure ExtraSystems_Struct
    <VBFixedArray(1)> Dim Time() As Short
    <VBFixedArray(1)> Dim Hum() As Short
    Dim On_Sec As Short
    Dim Off_Sec As Short
    <VBFixedArray(1)> Dim Temp() As Single

    Public Sub Initialize()
        ReDim Time(1)
        ReDim Hum(1)
        ReDim Temp(1)
    End Sub

End Structure
