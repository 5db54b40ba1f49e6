' Moves the radiant-heater settings in rad to or from the conversion buffer, for table version 2
' only. Sys_Temp_Curve shows and edits these fields in its grid, then copies and transmits this
' table ahead of its own.
Option Explicit On

Imports DalnoMex

Public Class Sys_RadiantHeaters
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Sys_Temp_Curve reads and writes Rad_Diff, High_Rad_Diff and Ignition_Rad_Time directly here,
    ''' through its grid rows 9, 10 and 11.
    ''' </summary>
    Public rad As Sys_RadiantHeaters_Struct

    Sub New()
        m_intTableCommandID = 102
        m_strTableName = "PB_Menu_S_8_8"

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Any other version leaves both rad and the buffer unchanged.
        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)

        ' Dummy has no grid row, but it is converted in sequence with the other fields.
        Dim iIndex As Integer = 1
        Utilities.ElementConverterA(conv_buf, rad.Ignition_Rad_Time, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, rad.Dummy, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, rad.Rad_Diff, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, rad.High_Rad_Diff, data_direction, iIndex)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean


    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

#Region "Validate Function"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

#End Region



End Class
