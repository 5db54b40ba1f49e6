''' <summary>
''' Holds 51 light schedule records, moves them to and from a conversion buffer, and edits records 1
''' to 50 in a grid whose extra columns depend on the plant setup. InitializeTable must run first to
''' pick up the relay layout and analog output objects. SetRowsAndColsNum then reads both to set the
''' two ramp-relay flags, the two dimmer flags and the column count. The display, fill and read-back
''' methods all walk those flags in one order, relays before dimmers, so column j means the same
''' field in each. Every public override acts only for table version 1.
''' </summary>
Public Class Light
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Records 0 to 50; the grid shows only records 1 to 50, while record 0 is moved through the
    ''' buffer with the rest.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 51
    Private light_table(ARRAY_SIZE - 1) As Light_Struct
    ''' <summary>
    ''' Flags for the two light ramps found in the relay layout; index 0 is the first ramp.
    ''' </summary>
    Private Light_Relay(1) As Byte
    ''' <summary>
    ''' Flags for analog outputs whose value is 5 or 6; the index is that value minus 5.
    ''' </summary>
    Private Light_Dimmer(1) As Byte
    Private m_objRelayLayout As RelayLayout
    Private m_objAnalogOutput As AnalogOutput
    Public Sub New()
        m_intTableCommandID = 47
        ' Each record's arrays are sized here, since CopyData indexes Intens and Relay and the
        ' record size below is taken from record 0.
        For index As Integer = 0 To 50
            light_table(index).Initialize()
        Next
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_8P"
        enable_send_to = True
        m_intRecordSize = Len(light_table(0))
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' _RelatedObjects is filled by the base call; objects are matched by runtime type name,
        ' and both must be found because SetRowsAndColsNum indexes them.
        For index As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(index).GetType().Name
                Case "RelayLayout"
                    m_objRelayLayout = _RelatedObjects(index)
                Case "AnalogOutput"
                    m_objAnalogOutput = _RelatedObjects(index)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Records 0 through 50 are passed field by field in one fixed order: two intensities, two
    ''' relays, day, start. Both directions share this sequence, so changing it shifts every later
    ''' field in the buffer.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim current_object As Integer = 0
        Dim current_field As Integer = 1
        For i As Integer = 0 To 50
            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).Intens(0), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).Intens(1), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).Relay(0), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).Relay(1), data_direction, current_field, IsBigEndian)

            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).Day, data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(Me.conv_buf, light_table(i).start, data_direction, current_field, IsBigEndian)
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim day_col As Integer
        Dim time_col As Integer
        Dim relay_col As Integer
        Dim dimmer_col As Integer
        Dim total_relay As Integer
        Dim total_dimmer As Integer
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Light0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Light1")
        For j = 0 To 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Day shows as a whole number; the start pattern turns a number such as 630 into 06:30.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:00:00}"

        ' time_col runs as the next free column after day and start: relay k gets header
        ' PPE_Light(k+2), dimmer k gets PPE_Light(k+4). With only ramp 2 and dimmer 1 set, column
        ' 2 is PPE_Light3 and column 3 is PPE_Light4.
        time_col = 2
        For k As Integer = 0 To 1
            If Light_Relay(k) = 1 Then
                dg_display.TheDataGrid.Columns(time_col).HeaderText = Language("PPE_Light" & (k + 2))
                dg_display.ColumnAlignment(time_col) = DataGridViewContentAlignment.MiddleCenter
                time_col += 1
                total_relay += 1
            End If
        Next
        For k As Integer = 0 To 1
            If Light_Dimmer(k) = 1 Then
                dg_display.TheDataGrid.Columns(time_col).HeaderText = Language("PPE_Light" & (k + 4))
                dg_display.ColumnAlignment(time_col) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(time_col) = "{0:0}"
                time_col += 1
                total_dimmer += 1
            End If
        Next
        ' A second pass from column 2 makes only the relay columns checkboxes; the dimmer columns
        ' after them keep the numeric format.
        time_col = 2
        For k As Integer = 0 To 1
            If Light_Relay(k) = 1 Then
                dg_display.ColumnPresentation(time_col) = New DataGridViewCheckBoxCell
                time_col += 1
            End If
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1
                SetRowsAndColsNumVer1()
        End Select
    End Sub
    Private Sub SetRowsAndColsNumVer1()
        m_intTableTotalRows = 50
        m_intTableTotalColumns = 2
        For k As Integer = 1 To 40
            ' Each of the 40 relay positions holding a light ramp sets its flag. Relay columns are
            ' counted from the flags afterwards, so the same ramp at two positions adds one column.
            Select Case m_objRelayLayout(k)
                Case modConsts.Relays.light_ramp_1, modConsts.Relays.light_ramp_2
                    ' The flag array has only indices 0 and 1, so this relies on the two ramp
                    ' codes being 129 and 130.
                    Light_Relay(m_objRelayLayout(k) - 129) = 1
            End Select
        Next
        For k As Integer = 0 To 1
            If Light_Relay(k) = 1 Then
                m_intTableTotalColumns += 1
            End If
        Next
        For k As Integer = 1 To 8
            ' Values 5 and 6 set dimmer flags 0 and 1; other values are ignored. Outputs 2 and 7
            ' holding 6 and 5 set both flags and add two columns.
            If m_objAnalogOutput(k) <= 6 AndAlso m_objAnalogOutput(k) >= 5 Then
                Light_Dimmer(m_objAnalogOutput(k) - 5) = 1
            End If
        Next
        For k As Integer = 0 To 1
            If Light_Dimmer(k) = 1 Then
                m_intTableTotalColumns += 1
            End If
        Next
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim j As Integer
        For i = 1 To m_intTableTotalRows
            dg_table.AddData(light_table(i).Day, i - 1, 0)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(light_table(i).start), i - 1, 1)

            ' The column walk restarts at 2 for every row and visits relays, then dimmers,
            ' matching the headers from DisplayDataGridVer1.
            j = 2
            For k As Integer = 0 To 1
                If Light_Relay(k) = 1 Then
                    dg_table.AddData(light_table(i).Relay(k), i - 1, j)
                    j += 1
                End If
            Next
            For k As Integer = 0 To 1
                If Light_Dimmer(k) = 1 Then
                    dg_table.AddData(light_table(i).Intens(k), i - 1, j)
                    j += 1
                End If
            Next
        Next

        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Grid row i goes back into record i+1, walking columns as UpdateDataGridVer1 does; changing
    ''' one walk without the other puts values in the wrong fields.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        Dim j As Integer
        For i As Integer = 0 To m_intTableTotalRows - 1
            light_table(i + 1).Day = dg_table(i, 0)
            light_table(i + 1).start = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1))

            j = 2
            For k As Integer = 0 To 1
                If Light_Relay(k) = 1 Then
                    ' Checkbox cells are compared as text: only exactly "False" clears the relay,
                    ' and any other value, empty included, sets it to 1.
                    If dg_table(i, j) = "False" Then
                        light_table(i + 1).Relay(k) = 0
                    Else
                        light_table(i + 1).Relay(k) = 1
                    End If
                    j += 1
                End If
            Next
            For k As Integer = 0 To 1
                If Light_Dimmer(k) = 1 Then
                    light_table(i + 1).Intens(k) = dg_table(i, j)
                    j += 1
                End If
            Next

        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
        End Select
    End Sub

End Class
