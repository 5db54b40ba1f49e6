''' <summary>
''' Five pairs of Single settings, each a two-element array at indices 0 and 1; Initialize must be
''' called first, since new instances leave every array Nothing.
''' </summary>
Friend Structure StaticPressure_Struct
    <VBFixedArray(1)> Dim Low_Temp() As Single
    <VBFixedArray(1)> Dim High_Temp() As Single
    <VBFixedArray(1)> Dim Low_Alarm() As Single
    <VBFixedArray(1)> Dim High_Alarm() As Single
    <VBFixedArray(1)> Dim Banb() As Single
    Public Sub Initialize()
        ReDim Me.Low_Temp(1)
        ReDim Me.High_Temp(1)
        ReDim Me.Low_Alarm(1)
        ReDim Me.High_Alarm(1)
        ReDim Me.Banb(1)
    End Sub
End Structure
