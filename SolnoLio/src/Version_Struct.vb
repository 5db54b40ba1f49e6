''' <summary>
''' Holds com and software version numbers; the old form has 16-bit com.
''' </summary>
Friend Structure Version_Struct
    Dim com As UInt32
    Dim software As UInt32
End Structure
Friend Structure VersionOld_Struct
    Dim com As UInt16
    Dim software As UInt32
End Structure
