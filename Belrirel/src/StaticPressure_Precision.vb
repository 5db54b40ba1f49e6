' Presents static pressure settings as a two-column, eleven-row grid and moves them to and from a
' byte buffer, keeping them in a StaticPressure_Struct as pairs of values. InitializeTable must
' run before any grid pass, because the ZeroPressure object it picks out of the related objects
' supplies the Zero_Pressure value that every conversion in both directions reads. CopyData moves
' the raw fields between the structure and conv_buf. ConvertDataFromStructureToDataTable fills the
' grid, ValueValidation checks each edited cell against unit-dependent limits, and UpdateStruct
' writes the grid back. Every public override does its work only when Table_Version is 1.
Imports DalnoMex
Imports SolnoLio
Public Class StaticPressure_Precision
    Inherits cTable

    ''' <summary>
    ''' Each field holds two values: index 0 feeds grid rows 1 to 5 and index 1 feeds rows 7 to 10.
    ''' </summary>
    Dim static_pressure As StaticPressure_Struct
    Dim m_objPressCardFaild As PressureCardFailedFlag
    ''' <summary>
    ''' Supplies Zero_Pressure to every Pressure_Convert call and stays Nothing until
    ''' InitializeTable finds a related object whose type is named ZeroPressure.
    ''' </summary>
    Dim m_objZeroPress As ZeroPressure
    Dim m_objInstallSetup As Setup

    Sub New()
        ' Identifiers read by the cTable base; the structure is initialized here so it is ready
        ' before CopyData or the grid methods index into it.
        Me.m_intTableCommandID = 35
        Me._ShowColumnsHeader = False
        Me.m_strTableName = "Menu_1_4P"
        Me.enable_send_to = True
        Me.static_pressure.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related objects are matched by runtime type name, not by position. When two share a type
        ' name the later one wins, and a type with no match leaves its field unchanged.
        For t As Int32 = 0 To Me._RelatedObjects.Count - 1
            Dim strObjectName As String = Me._RelatedObjects(t).GetType.Name
            If strObjectName = "PressureCard" Then
                Me.m_objPressCardFaild = Me._RelatedObjects(t)
            ElseIf strObjectName = "ZeroPressure" Then
                Me.m_objZeroPress = Me._RelatedObjects(t)
            ElseIf strObjectName = "Setup" Then
                Me.m_objInstallSetup = Me._RelatedObjects(t)
            End If
        Next
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Each of the ten fields moves as one byte in the fixed order below, so this order and
        ' count define the buffer layout; reordering them would shift every later value.
        Dim num_of_bytes As Integer = 1
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Low_Temp(0), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Low_Temp(1), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.High_Temp(0), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.High_Temp(1), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Low_Alarm(0), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Low_Alarm(1), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.High_Alarm(0), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.High_Alarm(1), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Banb(0), data_direction, num_of_bytes, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Me.static_pressure.Banb(1), data_direction, num_of_bytes, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            ' Nothing converts to False for a Boolean result, so any version other than 1 reports
            ' that the grid was not prepared.
            Return Nothing
        End If
    End Function

    '###############################################################################################
    '#                                                                                             #
    '#   Converts a structure of the Table to data for specific object of 'datagridDisplay'.       #
    '#                                                                                             #
    '###############################################################################################
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' The value column gets three decimals for Bar, Kg and KPa, two for Psi and none for
        ' Mm_Hg; a unit not listed keeps whatever format was already set.
        Select Case Me._PressureUnit
            Case PressureUnits.Bar
                dg_display.ColumnFormat(1) = "{0:0.000}"
            Case PressureUnits.Kg
                dg_display.ColumnFormat(1) = "{0:0.000}"
            Case PressureUnits.Mm_Hg
                dg_display.ColumnFormat(1) = "{0:0}"
            Case PressureUnits.KPa
                dg_display.ColumnFormat(1) = "{0:0.000}"
            Case PressureUnits.Psi
                dg_display.ColumnFormat(1) = "{0:0.00}"
        End Select

        ' Rows 0 and 6 carry only labels, separating the index-0 group (rows 1 to 5) from the
        ' index-1 group (rows 7 to 10).
        dg_display.SetRowAsHeader(0, 0)
        dg_display.SetRowAsHeader(6, 0)

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            Me.m_intTableTotalColumns = 2
            ' Eleven rows hold the two header rows plus the nine value rows filled in
            ' UpdateDataGridVer1.
            Me.m_intTableTotalRows = 11
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For t As Integer = 0 To Me.m_intTableTotalRows - 1
            ' Column 0 labels come from language keys PPE_Pressure0 through PPE_Pressure10, one
            ' per row.
            dg_table.AddData(Me.Language(("PPE_Pressure" & t)), t, 0)
        Next

        ' A last argument of 1 converts a stored value for display against the zero-pressure
        ' reference; UpdateStructVer1 passes 0 for the reverse direction.
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Low_Temp(0), Me.m_objZeroPress.Zero_Pressure, 1), 1, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.High_Temp(0), Me.m_objZeroPress.Zero_Pressure, 1), 2, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Low_Alarm(0), Me.m_objZeroPress.Zero_Pressure, 1), 3, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.High_Alarm(0), Me.m_objZeroPress.Zero_Pressure, 1), 4, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Banb(0), Me.m_objZeroPress.Zero_Pressure, 1), 5, 1)
        ' Row 6 is a header row, so its value cell is left empty.
        dg_table.AddData("", 6, 1)
        ' The second group has no High_Temp row, so Low_Temp(1) on row 7 is followed directly by
        ' Low_Alarm(1) on row 8.
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Low_Temp(1), Me.m_objZeroPress.Zero_Pressure, 1), 7, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Low_Alarm(1), Me.m_objZeroPress.Zero_Pressure, 1), 8, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.High_Alarm(1), Me.m_objZeroPress.Zero_Pressure, 1), 9, 1)
        dg_table.AddData(Me.Pressure_Convert(Me.static_pressure.Banb(1), Me.m_objZeroPress.Zero_Pressure, 1), 10, 1)

        ' Runs only after every row is written, so it sees the complete grid.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        ' Reads the same cells the grid fill wrote, converting back with direction 0. CSng needs
        ' numeric cell text, and ValueValidationVer1 puts the previous value back in place of
        ' non-numeric entries.
        Me.static_pressure.Low_Temp(0) = Me.Pressure_Convert(CSng(dg_table(1, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.High_Temp(0) = Me.Pressure_Convert(CSng(dg_table(2, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.Low_Alarm(0) = Me.Pressure_Convert(CSng(dg_table(3, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.High_Alarm(0) = Me.Pressure_Convert(CSng(dg_table(4, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.Banb(0) = Me.Pressure_Convert(CSng(dg_table(5, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.Low_Temp(1) = Me.Pressure_Convert(CSng(dg_table(7, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.Low_Alarm(1) = Me.Pressure_Convert(CSng(dg_table(8, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.High_Alarm(1) = Me.Pressure_Convert(CSng(dg_table(9, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
        Me.static_pressure.Banb(1) = Me.Pressure_Convert(CSng(dg_table(10, 1)), Me.m_objZeroPress.Zero_Pressure, 0)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim maximum As Object = 0
        Dim minimum As Object = 0
        ' The raw cell content is kept as an Object; the later comparisons with 0 and with the
        ' limits depend on late-bound conversion of it.
        Dim user_value As Object = dg_table(row_num, col_num)
        If user_value.ToString = "" Then
            '################################################
            '# Empty field                                  #
            '################################################
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Return
        ElseIf Utilities.CheckMinus(user_value) = False Or IsNumeric(user_value) = False Then
            '################################################
            '# Minus value or none numeric value            #
            '################################################
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Return
        ElseIf (row_num = 3 And user_value = 0) Or (row_num = 8 And user_value = 0) Then
            Dim instruction_message As String = ""
            instruction_message = Me.Language("PPE_MessagePressure0") & vbCrLf
            instruction_message &= Me.Language("PPE_MessagePressure1") & vbCrLf
            instruction_message &= Me.Language("PPE_MessagePressure2") & vbCrLf
            instruction_message &= Me.Language("PPE_MessagePressure3")
            MessageBox.Show(instruction_message, Me.m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Limits depend on the current unit, and the Banb rows 5 and 10 also get a nonzero
        ' minimum. For example, in Psi the value 0.3 is rejected on row 5 because it is below 0.5,
        ' but it passes on row 4.
        Select Case Me._PressureUnit
            Case PressureUnits.Bar
                maximum = 1.023
                minimum = 0
                If row_num = 5 Or row_num = 10 Then minimum = 0.049
            Case PressureUnits.Kg
                maximum = 0.411
                minimum = 0
                If row_num = 5 Or row_num = 10 Then minimum = 0.02
            Case PressureUnits.Mm_Hg
                maximum = 102
                minimum = 0
                If row_num = 5 Or row_num = 10 Then minimum = 5
            Case PressureUnits.KPa
                maximum = 1.044
                minimum = 0
                If row_num = 5 Or row_num = 10 Then minimum = 0.05
            Case PressureUnits.Psi
                maximum = 10.44
                minimum = 0
                If row_num = 5 Or row_num = 10 Then minimum = 0.5
        End Select

        ' Out-of-range input shows the allowed bounds and puts the previous value back in the
        ' cell.
        If Utilities.CheckMinMaxValue(user_value, minimum, maximum) = False Then
            Utilities.ShowMinMaxMsg(Me.Language("PPE_Message3"), minimum, maximum)
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Return
        End If

        ' Only a value that passes every check becomes the fallback for this cell.
        Me.help_array(row_num, col_num) = user_value
    End Sub

End Class

''' <summary>
''' Pairs of Short and Single values sit beside single Byte and Single fields. Initiailze must be
''' called before the arrays are indexed, because VBFixedArray does not allocate arrays inside a
''' structure.
''' </summary>
Friend Structure NaturalConditions_Struct
    Dim Rain As Byte
    Dim Dummy As Byte
    <VBFixedArray(1)> Dim Day() As Short
    <VBFixedArray(1)> Dim Time() As Short
    <VBFixedArray(1)> Dim Wind() As Single
    Dim Temp_Band As Single
    <VBFixedArray(1)> Dim Diff() As Single
    <VBFixedArray(1)> Dim Out_Temp() As Single

    Public Sub Initiailze()
        ' ReDim with upper bound 1 gives indices 0 and 1, matching the VBFixedArray(1)
        ' declarations.
        ReDim Me.Day(1)
        ReDim Me.Time(1)
        ReDim Me.Wind(1)
        ReDim Me.Diff(1)
        ReDim Me.Out_Temp(1)
    End Sub
End Structure
