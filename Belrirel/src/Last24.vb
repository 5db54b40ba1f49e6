Friend Structure Last24
    'Today's 24 hour consumption total
    <VBFixedArray(1, 23)> Public Today(,) As Single
    'Last's day same 24 hours consumption total
    <VBFixedArray(1, 23)> Public Last_Day(,) As Single

    Public Sub Initialize()

        ' The arrays are Nothing until this ReDim runs; VBFixedArray does not allocate them.
        ReDim Me.Today(1, 23), Me.Last_Day(1, 23)
    End Sub
End Structure
