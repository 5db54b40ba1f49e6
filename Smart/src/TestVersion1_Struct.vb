''' <summary>
''' Value type holding two unsigned 32-bit fields, com and software.
''' </summary>
Friend Structure TestVersion1_Struct
    Public com As UInt32
    Public software As UInt32
End Structure
