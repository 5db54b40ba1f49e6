' Holds three daily feed values; call Initialize before indexing the array.
Imports DalnoMex

Public Structure HistoryFeed_struct
    <VBFixedArray(2)> Public Daily_Feed() As Single

    Public Sub Initialize()
        ReDim Daily_Feed(2)
    End Sub
End Structure
