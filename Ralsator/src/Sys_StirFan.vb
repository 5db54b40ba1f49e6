' Moves the stir-fan settings in stir_fan (StirFlag, Dummy, Stir_Dev, stir_Duration) to or from
' the conversion buffer, and only when the table version is 2. It follows the same pattern as
' Sys_RadiantHeaters, with its own command ID and an empty table name.
Option Explicit On

Imports DalnoMex

Public Class Sys_StirFan

    Inherits SolnoLio.cTable

    Public stir_fan As Sys_StirFan_Struct


    Sub New()

        m_intTableCommandID = 104
        m_strTableName = ""

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Any other version copies nothing in either direction.
        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)

        ' iIndex starts at 1 and all four calls share it in the order listed. data_direction, such
        ' as ToByteArray, sets which way each field moves.
        Dim iIndex As Integer = 1
        Utilities.ElementConverterA(conv_buf, stir_fan.StirFlag, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, stir_fan.Dummy, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, stir_fan.Stir_Dev, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, stir_fan.stir_Duration, data_direction, iIndex)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean


    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)


    End Sub


End Class
