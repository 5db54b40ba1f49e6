''' <summary>
''' Record of one cool value and two daily water values, allocated by Initialize.
''' </summary>
Friend Structure HistoryWater_struct

    Dim cool As Single
    <VBFixedArray(1)> Dim Daily_Water() As Single

    Public Sub Initialize()

        ReDim Daily_Water(1)

    End Sub

End Structure
