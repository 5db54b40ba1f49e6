' Wraps one Short that is converted to or from position 1 of the conversion buffer for table
' version 1 and read back through the parameterless Item property. The grid overrides are empty,
' and PrepareGridForDisplay reports True.
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class DayRunTime
    Inherits cTable
    Private day_run_time As Short
    Public Sub New()
        m_intTableCommandID = 11
    End Sub
    Public ReadOnly Property [Item]() As Short
        Get
            Return day_run_time
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Other table versions skip the conversion, so Item keeps its last value, which is 0
        ' before the first version 1 conversion.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ElementConverter(conv_buf, day_run_time, data_direction, 1, Me.IsBigEndian)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


    End Sub
End Class
