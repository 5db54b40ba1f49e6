''' <summary>
''' Command IDs of the 4.06 tables that are written with a command of their own. The 4.06 tables
''' hold 157 to 165; 161 is the one left free among them.
''' </summary>
Public Module com_io
    Public Enum eVelvonoCommandsID
        WRITE_VariablerHeatersEvent = 161
    End Enum
End Module
