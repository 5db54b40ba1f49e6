''' <summary>
''' Holds a day and temperature pair in a TempReminder_Struct for table command 70, with read-write
''' properties over both fields. The pair moves through conv_buf when Table_Version is 1. Setters
''' change only the local structure; values reach or leave conv_buf only when CopyData runs.
''' </summary>
Public Class TempReminder
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 70
    End Sub
    Private temp_reminder As TempReminder_Struct
    Property Day As Int16
        Get
            Return temp_reminder.Day
        End Get
        Set(value As Int16)
            temp_reminder.Day = value
        End Set
    End Property
    Property Temp As Int16
        Get
            Return temp_reminder.temp
        End Get
        Set(value As Int16)
            temp_reminder.temp = value
        End Set
    End Property
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        Dim byte_index As Integer = 1
        ' Allocates the buffer on first use. ReDim takes an upper bound, so the buffer holds
        ' m_intTotalTableDataSize + 1 bytes.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' Day comes first and temp right after it, sharing one running byte_index that starts at
        ' 1.
        DalnoMex.Utilities.ElementConverterA(conv_buf, temp_reminder.Day, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, temp_reminder.temp, data_direction, byte_index)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
