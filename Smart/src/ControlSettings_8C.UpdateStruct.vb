' Passes structure updates for this table to the version 5 routine and ignores every other table
' version.
Option Explicit On

Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Only Table_Version 5 does any work, so for any other version this call does nothing.
        If Me.Table_Version = 5 Then UpdateStructVer5(dg_table, dg_display)

    End Sub

End Class
