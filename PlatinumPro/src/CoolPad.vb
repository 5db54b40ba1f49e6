''' <summary>
''' Cool pad program: one CoolPad_Struct record per row (day, start and end time, from
''' temperature, to humidity, on and off time).
''' </summary>
Public Class CoolPad
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One record per program row, rows 0 to 19.
    ''' </summary>
    Private Const ROWS As Integer = 20
    Private m_arrCoolPad(ROWS - 1) As CoolPad_Struct

    Public Sub New()
        MyBase.New()
        ' No file fixes the cool pad's command: 110 is a choice (README).
        m_intTableCommandID = 110
        _ShowColumnsHeader = True
        enable_send_to = True
        m_intRecordSize = 16
        ' 20 rows × 16 bytes gives a 320-byte table.
        m_intTotalTableDataSize = ROWS * m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' ReDim conv_buf(320) makes elements 0 to 320. Index starts at 1, so bytes 1 to 320 hold
        ' the rows. An existing buffer is reused.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        For i As Integer = 0 To ROWS - 1
            ' The field order must match the controller record, and both directions use it.
            ' From_Temp comes last on the wire but is shown in column 3.
            ElementConverterA(conv_buf, m_arrCoolPad(i).Day, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).start, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).P_End, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).To_Hum, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).P_On, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).Off, data_direction, index)
            ElementConverterA(conv_buf, m_arrCoolPad(i).From_Temp, data_direction, index)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_Cool_Pad" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Column 3 is the from-temperature, shown with one decimal after DiffToView.
        dg_display.ColumnFormat(3) = "{0:0.0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = ROWS
        ' These 7 columns match data indices 0 to 6 and the header keys PPE_Cool_Pad0 to
        ' PPE_Cool_Pad6.
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To ROWS - 1
            dg_table.AddData(m_arrCoolPad(i).Day, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(m_arrCoolPad(i).start), i, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_arrCoolPad(i).P_End), i, 2)
            ' DiffToView here pairs with DiffToTransmit in UpdateStruct, so the stored value keeps
            ' the controller's scale.
            dg_table.AddData(DiffToView(m_arrCoolPad(i).From_Temp), i, 3)
            dg_table.AddData(m_arrCoolPad(i).To_Hum, i, 4)
            dg_table.AddData(m_arrCoolPad(i).P_On, i, 5)
            dg_table.AddData(m_arrCoolPad(i).Off, i, 6)
        Next
        ' Snapshots the displayed values into help_array.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To ROWS - 1
            m_arrCoolPad(i).Day = dg_table(i, 0)
            ' Times are shown as text and stored as numbers through the Utilities conversions, the
            ' reverse of ConvertDataFromStructureToDataTable.
            m_arrCoolPad(i).start = Utilities.FromTimeToNum(dg_table(i, 1))
            m_arrCoolPad(i).P_End = Utilities.FromTimeToNum(dg_table(i, 2))
            m_arrCoolPad(i).From_Temp = DiffToTransmit(dg_table(i, 3))
            m_arrCoolPad(i).To_Hum = dg_table(i, 4)
            m_arrCoolPad(i).P_On = dg_table(i, 5)
            m_arrCoolPad(i).Off = dg_table(i, 6)
        Next
    End Sub

End Class
