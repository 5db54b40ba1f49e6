''' <summary>
''' Holds one signed 16-bit run-time value for table command 77, returned by the read-only Item
''' property. CopyData moves it between the field and conv_buf at element position 1, only when
''' Table_Version is 1, so other versions keep the last value. Grid preparation returns True, while
''' the other overrides do nothing.
''' </summary>
Public Class MinuteRunTime
    Inherits SolnoLio.cTable

    Private minute_run_time As Short

    Public Sub New()
        m_intTableCommandID = 77
    End Sub

    ''' <summary>
    ''' Being Short, this cannot hold values above 32767, unlike the UInt16 used for the day run
    ''' time.
    ''' </summary>
    Public ReadOnly Property Item() As Short
        Get
            Return minute_run_time
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        DalnoMex.Utilities.ElementConverter(conv_buf, minute_run_time, data_direction, 1)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct( _
        ByRef dg_table As DalnoMex.datagridTable, _
        ByRef dg_display As DalnoMex.datagridDisplay, _
        Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
