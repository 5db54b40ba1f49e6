
''' <summary>
''' Scale weighing begin and end times (command 136), read and sent together with the bird scale
''' settings, which show them; this table has no grid of its own.
''' </summary>
Public Class ScaleTimes
    Inherits cTable

    Structure ScaleTimes_Struct
        Public Begin_time As Short
        Public End_time As Short
    End Structure

    ''' <summary>
    ''' Holds both times as CopyData moves them to or from conv_buf; the properties read and write
    ''' these fields directly, with no range check.
    ''' </summary>
    Private scale_times As ScaleTimes_Struct

    Public Sub New()
        m_intTableCommandID = 136
        _ShowColumnsHeader = True
    End Sub

    Public Property BeginTime() As Short
        Get
            Return scale_times.Begin_time
        End Get
        Set(ByVal value As Short)
            scale_times.Begin_time = value
        End Set
    End Property

    Public Property EndTime() As Short
        Get
            Return scale_times.End_time
        End Get
        Set(ByVal value As Short)
            scale_times.End_time = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Both calls share j, which starts at 1; keep Begin_time before End_time so the order in
        ' the buffer stays the same, and IsBigEndian sets the byte order of each Short.
        Dim j As Integer = 1
        ElementConverter(conv_buf, scale_times.Begin_time, data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, scale_times.End_time, data_direction, j, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Returns True with no grid setup.
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    ''' <summary>
    ''' With an empty body, grid edits never reach scale_times; only the properties and a CopyData
    ''' read change it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
