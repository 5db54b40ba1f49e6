''' <summary>
''' Holds three daily feed values; call Initialize before using the array.
''' </summary>
Friend Structure HistoryFeed_struct
    'Daily Feed
    <VBFixedArray(2)> Dim Daily_Feed() As Single
    Sub Initialize()
        ' Upper bound 2 allocates indices 0 to 2, matching VBFixedArray(2).
        ReDim Daily_Feed(2)
    End Sub
End Structure
