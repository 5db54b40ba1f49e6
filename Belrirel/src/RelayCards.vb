''' <summary>
''' Keeps eight relay-card bytes for table command 75. They are filled from or written to conv_buf
''' one byte per card when Table_Version is 1, and read back through a 1-based default indexer.
''' </summary>
Public Class RelayCards
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 75
        _ShowColumnsHeader = True
    End Sub
    Private relay_cards(7) As Byte
    Default ReadOnly Property RelayCard(ByVal index As Integer) As Byte
        Get
            ' Valid card numbers are 1 to 8 and map to slots 0 to 7. Any other number shows a
            ' message box and returns 0, which callers cannot tell apart from a stored 0.
            If index > 0 And index < 9 Then
                Return relay_cards(index - 1)
            Else
                MessageBox.Show("No relay card " & index)
                Return 0
            End If
        End Get
    End Property
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        For i As Integer = 0 To 7
            ' Card slot i sits at byte i + 1, so slots 0 to 7 occupy bytes 1 to 8.
            DalnoMex.Utilities.ElementConverter(conv_buf, relay_cards(i), data_direction, i + 1)
        Next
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
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
