''' <summary>
''' Holds Func, Dummy and a two-element V_Out array that Initialize must allocate.
''' </summary>
Friend Structure AnalogOutput_Struct
    Dim Func As Byte
    Dim Dummy As Byte

    <VBFixedArray(1)> Dim V_Out() As Single

    Public Sub Initialize()
        ReDim V_Out(1)
    End Sub

End Structure
