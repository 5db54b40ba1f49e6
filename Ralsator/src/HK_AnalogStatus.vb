' Holds a device's analog status table (command ID 131) in one of two byte layouts and shows its
' eight analog outputs in a read-only three-column grid. CopyData and
' ConvertDataFromStructureToDataTable both dispatch on Table_Version: version 4 uses the
' AnalogStatus_Struct layout and version 9 uses AnalogStatusVer9_Struct. Any other version leaves
' the structures and the grid untouched. CopyData moves bytes between conv_buf and the active
' structure in a fixed field order. The grid routines then read only the out values from that
' structure and label each row with the function set in m_arrayAnalogOutputs.
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Version 9 layout: the same fields as AnalogStatus_Struct followed by eight V_out bytes, 26 bytes
''' in all against 18.
''' </summary>
Friend Structure AnalogStatusVer9_Struct
    Public v_speed() As Byte
    Public light() As Byte
    Public stir_speed() As Byte
    Public out() As Byte
    Public V_out() As Byte

    ''' <summary>
    ''' Must run before CopyData. ReDim with upper bound n gives n+1 elements, so the sizes are 4,
    ''' 4, 2, 8 and 8, matching the CopyDataVer9 loops.
    ''' </summary>
    Public Sub Initialize()
        ReDim Me.v_speed(3)
        ReDim Me.light(3)
        ReDim Me.stir_speed(1)
        ReDim Me.out(7)
        ReDim Me.V_out(7)
    End Sub
End Structure
''' <summary>
''' Version 4 layout: 4 + 4 + 2 + 8 = 18 bytes.
''' </summary>
Friend Structure AnalogStatus_Struct
    Public v_speed() As Byte
    Public light() As Byte
    Public stir_speed() As Byte
    Public out() As Byte
    Public Sub Initialize()
        ReDim Me.v_speed(3)
        ReDim Me.light(3)
        ReDim Me.stir_speed(1)
        ReDim Me.out(7)
    End Sub
End Structure
Public Class HK_AnalogStatus
    Inherits cPlatinumTable

    Private analog_status As AnalogStatus_Struct
    Private analog_statusVer9 As AnalogStatusVer9_Struct

    ''' <summary>
    ''' Both layouts are sized up front, so whichever Table_Version arrives later can be copied
    ''' without further setup.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 131
        _ShowColumnsHeader = True
        analog_status.Initialize()
        analog_statusVer9.Initialize()
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Me.Table_Version = 4 Then
            CopyDataVer4(data_direction)
        ElseIf Me.Table_Version = 9 Then
            CopyDataVer9(data_direction)
        End If

    End Sub
    ''' <summary>
    ''' indx starts at 1 and the same variable goes to every ElementConverterA call, so the loop
    ''' order below is the byte order in conv_buf, and reordering the loops would swap fields.
    ''' data_direction decides whether bytes flow into or out of the structure.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)

        Dim i As Integer
        Dim count As Integer = 0
        Dim indx As Integer = 1

        For i = 0 To 3
            Call Utilities.ElementConverterA(conv_buf, analog_status.v_speed(i), data_direction, indx)
        Next
        For i = 0 To 3
            Call Utilities.ElementConverterA(conv_buf, analog_status.light(i), data_direction, indx)
        Next
        For i = 0 To 1
            Call Utilities.ElementConverterA(conv_buf, analog_status.stir_speed(i), data_direction, indx)
        Next
        For i = 0 To 7
            Call Utilities.ElementConverterA(conv_buf, analog_status.out(i), data_direction, indx)
        Next

    End Sub
    ''' <summary>
    ''' Same sequence as CopyDataVer4 with the eight V_out bytes appended last, so the first 18
    ''' bytes line up with the version 4 layout.
    ''' </summary>
    Private Sub CopyDataVer9(ByVal data_direction As DataDirection)

        Dim i As Integer
        Dim count As Integer = 0
        Dim indx As Integer = 1

        For i = 0 To 3
            Call Utilities.ElementConverterA(conv_buf, analog_statusVer9.v_speed(i), data_direction, indx)
        Next
        For i = 0 To 3
            Call Utilities.ElementConverterA(conv_buf, analog_statusVer9.light(i), data_direction, indx)
        Next
        For i = 0 To 1
            Call Utilities.ElementConverterA(conv_buf, analog_statusVer9.stir_speed(i), data_direction, indx)
        Next
        For i = 0 To 7
            Call Utilities.ElementConverterA(conv_buf, analog_statusVer9.out(i), data_direction, indx)
        Next
        For i = 0 To 7
            Call Utilities.ElementConverterA(conv_buf, analog_statusVer9.V_out(i), data_direction, indx)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' To prevent changes made by user (through keyboard)
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("HK_ScalesAndFeedNo"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("Function"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("PP_Analog Output"))
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True

    End Function
    ''' <summary>
    ''' Eight rows, one per out byte; the columns are output number, function and value.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 8
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Me.Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        ElseIf Me.Table_Version = 9 Then
            UpdateDataGridVer9(dg_table)
        End If

    End Sub
    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        Dim Analog_Outputs As New List(Of modConsts.Analog_Outputs)

        ' Every cell starts as "-----", so rows with no function or value still show a
        ' placeholder.
        For i As Integer = 0 To m_intTableTotalRows - 1
            For j As Integer = 0 To m_intTableTotalColumns - 1
                dg_table(i, j) = "-----"
            Next
        Next
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next

        ' Row i's function comes from m_arrayAnalogOutputs(i). The language key is built from the
        ' enum name, so an entry of NONE looks up "PP_AnalogOutputNONE".
        For i As Integer = 0 To m_arrayAnalogOutputs.Length - 1
            Analog_Outputs.Add(CType(m_arrayAnalogOutputs(i), modConsts.Analog_Outputs))
            dg_table(i, 1) = Language.Item("PP_AnalogOutput" & Analog_Outputs(i).ToString)
        Next
        ' Reads Analog_Outputs(0) to (7), so m_arrayAnalogOutputs must hold at least eight
        ' entries. Rows whose function is NONE keep the placeholder, and a stored out value of 40
        ' shows as "40%".
        For i As Integer = 0 To 7
            If Analog_Outputs(i) <> modConsts.Analog_Outputs.NONE Then
                dg_table(i, 2) = CStr(Me.analog_status.out(i)) & "%"
            End If
        Next

    End Sub
    Private Sub UpdateDataGridVer9(ByRef dg_table As datagridTable)

        Dim Analog_Outputs As New List(Of modConsts.Analog_Outputs)

        For i As Integer = 0 To m_intTableTotalRows - 1
            For j As Integer = 0 To m_intTableTotalColumns - 1
                dg_table(i, j) = "-----"
            Next
        Next

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next

        ' Version 9 skips the first entry of m_arrayAnalogOutputs: with nine entries, indices 1 to
        ' 8 fill rows 0 to 7.
        For i As Integer = 0 To m_arrayAnalogOutputs.Length - 2
            Analog_Outputs.Add(CType(m_arrayAnalogOutputs(i + 1), modConsts.Analog_Outputs))
            dg_table(i, 1) = Language.Item("PP_AnalogOutput" & Analog_Outputs(i).ToString)
        Next

        ' Reads eight functions, so m_arrayAnalogOutputs must hold at least nine entries in this
        ' version.
        For i As Integer = 0 To 7
            If Analog_Outputs(i) <> modConsts.Analog_Outputs.NONE Then
                dg_table(i, 2) = CStr(Me.analog_statusVer9.out(i)) & "%"
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empty, so grid edits never flow back into either structure; together with ReadOnly, the
    ''' table is display-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

End Class
