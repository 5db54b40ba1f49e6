' Record pairing a Single Speed with a four-byte max array that Initialize allocates.
#If compact_framework Then
Imports Velvono3.Velvono3Classes
#End If

Friend Structure WindProgram_Struct
    Dim Speed As Single
    <VBFixedArray(3)> Dim max() As Byte
    Public Sub Initialize()
        ReDim max(3)
    End Sub
End Structure
