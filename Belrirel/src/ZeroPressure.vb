''' <summary>
''' Holds one Single pressure value for table command 16. It is read from or written to conv_buf
''' only when Table_Version is 1, and exposed read-only as Zero_Pressure.
''' </summary>
Public Class ZeroPressure
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 16
    End Sub

    ''' <summary>
    ''' Changes only through CopyDataVer1; there is no setter, so nothing else in this class alters
    ''' it.
    ''' </summary>
    Private zero_press As Single
    ReadOnly Property Zero_Pressure As Single
        Get
            Return zero_press
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)

        Dim byte_num As Integer = 1

        ' The value starts at byte 1, and its byte order is taken from IsBigEndian rather than
        ' from a fixed default.
        DalnoMex.Utilities.ElementConverter(conv_buf, zero_press, data_direction, byte_num, IsBigEndian)

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(col_num As Integer, row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
