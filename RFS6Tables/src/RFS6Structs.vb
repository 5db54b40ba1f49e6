' Data layouts of the RFS6 tables that the table files use and do not declare.
''' <summary>
''' Controller date, one byte per field (ManagmentDate, command 14); yy is the year minus 2000.
''' </summary>
Public Structure Date_Struct
    Dim dd As Byte
    Dim MM As Byte
    Dim yy As Byte
    Dim Day_Of_Week As Byte
End Structure

''' <summary>
''' Version words of command 1 (TestVersion): a 16-bit communication version and a 32-bit
''' software version (same layout as the other parts' TestVersion1_Struct).
''' </summary>
Friend Structure TestVersion1_Struct
    Dim com As UInt16
    Dim software As UInt32
End Structure
