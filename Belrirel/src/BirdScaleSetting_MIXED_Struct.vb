''' <summary>
''' Holds male and female two-byte ranges for the mixed mode; Initialize allocates both arrays.
''' </summary>
Structure BirdScaleSetting_MIXED_Struct
    <VBFixedArray(1)> Dim Male_Range() As Byte
    <VBFixedArray(1)> Dim Female_Range() As Byte
    Sub Initialize()
        ReDim Male_Range(1)
        ReDim Female_Range(1)
    End Sub
End Structure
