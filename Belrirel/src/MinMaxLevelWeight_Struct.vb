''' <summary>
''' Holds Day, a two-element Cfm_Lb array and max; Initialize allocates the array.
''' </summary>
Friend Structure MinMaxLevelWeight_Struct
    Public Day As Short
    <VBFixedArray(1)> Public Cfm_Lb As Single()
    Public max As Byte
    Public dummy As Byte
Public Sub Initialize()
        ReDim Cfm_Lb(1)
    End Sub
End Structure
