' Holds the settings of four extra systems and moves them between a conversion buffer, a struct
' array and an editable grid; the table is sent under command ID 49. CopyData writes or reads the
' shared buffer. ConvertDataFromStructureToDataTable puts each system into its own grid column,
' and UpdateStruct reads the edited columns back into the array. Every public override acts only
' when Table_Version is 1. The row and column counts set by SetRowsAndColsNum must match the
' four-element array, or the column loops run out of range.
Partial Public Class ExtraSystems
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Four entries, indices 0 to 3; grid column n (1 to 4) shows entry n-1, so the column count of
    ''' 5 is one label column plus one per entry.
    ''' </summary>
    Dim extra_systems(3) As ExtraSystems_Struct

    Sub New()

        'this function is the initialization block of the class 

        'calling colors table constructor  use every time on your new class
        MyBase.New()
        'assign command id for pc
        Me.m_intTableCommandID = 49
        'TableEX=0x31 +Device address
        'initialze extra systems structure, sent in single command 
        For i = 0 To 3
            ' Each struct is initialized here, before any copy or grid method reads its fields.
            extra_systems(i).Initialize()
        Next
        'make sure to show coloumn header 
        MyBase._ShowColumnsHeader = True
        'assign table name
        MyBase.m_strTableName = "Menu_2_10P"
        'in order to be able to send to several devices
        MyBase.enable_send_to = True

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        'call the revision function according to table version 
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' j is the running position in conv_buf, starting at 1 and shared by every conversion in
        ' the loop, so the order of calls fixes the buffer layout: per system Time(0), Time(1),
        ' Hum(0), Hum(1), On_Sec, Off_Sec, Temp(0), Temp(1). This differs from the grid row order,
        ' so change neither order without checking the other.
        Dim j As Integer = 1
        For i = 0 To 3

            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Time(0), data_direction, j, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Time(1), data_direction, j, IsBigEndian)

            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Hum(0), data_direction, j, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Hum(1), data_direction, j, IsBigEndian)

            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).On_Sec, data_direction, j, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Off_Sec, data_direction, j, IsBigEndian)

            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Temp(0), data_direction, j, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, extra_systems(i).Temp(1), data_direction, j, IsBigEndian)


        Next


    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If (Table_Version = 1) Then
            ' For any version other than 1 the function ends without a Return and so yields the
            ' Boolean default False.
            Return DisplayDataGridVer1(dg_display)
        Else
        End If


    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        'set headers for dg_display (dataGridView) 
        For i = 1 To (m_intTableTotalColumns - 1)
            ' The integer i becomes the header text, so the system columns are headed 1 to 4.
            dg_display.TheDataGrid.Columns(i).HeaderText = i
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        'set data grid headers and alignment
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Extra_Sysytem9")
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        'for time on 1 
        dg_display.RowFormat(0) = "{0:00:00}"

        'for time off 1 
        dg_display.RowFormat(1) = "{0:00:00}"

        'for temp 1
        dg_display.RowFormat(2) = "{0:0.0}"

        'for temp 2 
        dg_display.RowFormat(3) = "{0:0.0}"

        'for humidity 1
        dg_display.RowFormat(4) = "{0:0}"

        'for humidity 2 
        dg_display.RowFormat(5) = "{0:0}"

        'for on sec
        dg_display.RowFormat(6) = "{0:0}"

        'for off sec 
        dg_display.RowFormat(7) = "{0:0}"


        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()

        'this function defines the col and row numbers for the cTable class
        If (Table_Version = 1) Then
            ' Column 0 holds the row labels and columns 1 to 4 hold the four systems; the eight
            ' rows are one per field.
            Me.m_intTableTotalColumns = 5
            Me.m_intTableTotalRows = 8

        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub


    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        'set all the dga table values
        For i = 1 To Me.m_intTableTotalRows
            ' Labels come from the language keys PPE_Extra_Sysytem1 to PPE_Extra_Sysytem8; Trim
            ' removes the leading space Str puts before a positive number, e.g. Str(3) gives " 3".
            dg_table.AddData(Language("PPE_Extra_Sysytem" & Trim(Str(i))), i - 1, 0)
        Next

        ' With 5 columns this runs j = 0 to 3 and writes system j into column j+1. Rows 0-1 hold
        ' times, 2-3 temperatures, 4-5 humidity and 6-7 on and off seconds, matching the RowFormat
        ' rows set in DisplayDataGridVer1.
        For j = 0 To Me.m_intTableTotalColumns - 2
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(extra_systems(j).Time(0)), 0, j + 1)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(extra_systems(j).Time(1)), 1, j + 1)

            dg_table.AddData(TempToView(extra_systems(j).Temp(0), False), 2, j + 1)
            dg_table.AddData(TempToView(extra_systems(j).Temp(1), False), 3, j + 1)

            dg_table.AddData(extra_systems(j).Hum(0), 4, j + 1)
            dg_table.AddData(extra_systems(j).Hum(1), 5, j + 1)

            dg_table.AddData(extra_systems(j).On_Sec, 6, j + 1)
            dg_table.AddData(extra_systems(j).Off_Sec, 7, j + 1)


        Next
        'call UpdateHelpArray
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Only dg_table is used; dg_display and AbortTransmit are not read here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        For j = 1 To m_intTableTotalColumns - 1
            ' Mirrors UpdateDataGridVer1: column j feeds element j-1. Times and temperatures go
            ' back through FromTimeToNum and TempToTransmit, and the other fields are assigned as
            ' read.
            extra_systems(j - 1).Time(0) = DalnoMex.Utilities.FromTimeToNum(dg_table(0, j, -1))
            extra_systems(j - 1).Time(1) = DalnoMex.Utilities.FromTimeToNum(dg_table(1, j, -1))

            extra_systems(j - 1).Temp(0) = TempToTransmit(dg_table(2, j, -1))
            extra_systems(j - 1).Temp(1) = TempToTransmit(dg_table(3, j, -1))

            extra_systems(j - 1).Hum(0) = dg_table(4, j, -1)
            extra_systems(j - 1).Hum(1) = dg_table(5, j, -1)

            extra_systems(j - 1).On_Sec = dg_table(6, j, -1)
            extra_systems(j - 1).Off_Sec = dg_table(7, j, -1)

        Next


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)



        ' Validation is delegated only for version 1; for other versions nothing is checked.
        If (Table_Version = 1) Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If


    End Sub

End Class
