' Edits a single record of three silo settings (minimum fill, fill detection and resume time) and
' exchanges it with the controller as one fixed-size block. CopyData moves the fields in one order
' in both directions, while the grid shows them in a different row order. Weights go through
' WeightToViewNoFormat for display and WeightToTransmit on the way back. ValueValidation keeps
' fill detection no greater than minimum fill and restores rejected cells from help_array.
Imports System.Windows.Forms
Imports DalnoMex

Public Class SiloSetting
    Inherits cPlatinumProTable

#Region "Structures"
    Structure FeedBinSetting_Struct
        Dim Resume_Time As Byte
        Dim Min_Fill As Single
        Dim Fill_Detection As Single
    End Structure
#End Region

#Region "Subs"
    Public Sub New()
        m_intTableCommandID = 69
        _ShowColumnsHeader = False
        enable_send_to = True
        ' The record size comes from the structure, and InitializeTable uses it as the whole
        ' table's data size because there is only one record.
        m_intRecordSize = Utilities.sizeof(m_structSiloSetting)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        With m_structSiloSetting
            ' This field order defines the block layout in both directions: resume time, minimum
            ' fill, then fill detection.
            ElementConverterA(conv_buf, .Resume_Time, data_direction, index)
            ElementConverterA(conv_buf, .Min_Fill, data_direction, index)
            ElementConverterA(conv_buf, .Fill_Detection, data_direction, index)
        End With
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        dg_display.ColumnFormat(1) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Three rows, one per setting, with the label in column 0 and the value in column 1.
        m_intTableTotalRows = 3 'must determined by hand
        m_intTableTotalColumns = 2 'number of data columns
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1 'column names
            dg_table.item(i, 0) = Language.Item("PP_Silo_Set" & (i + 1))
        Next
        With m_structSiloSetting 'Copy data from structure to data table
            ' Row 0 is minimum fill, row 1 fill detection and row 2 resume time, which differs
            ' from the order CopyData uses.
            dg_table.item(0, 1) = WeightToViewNoFormat(.Min_Fill)
            dg_table.item(1, 1) = WeightToViewNoFormat(.Fill_Detection)
            dg_table.item(2, 1) = .Resume_Time
        End With
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        With m_structSiloSetting 'Copy data from table to struct
            .Min_Fill = WeightToTransmit(dg_table.item(0, 1))
            .Fill_Detection = WeightToTransmit(dg_table.item(1, 1))
            ' Resume time is not converted; the grid value is assigned straight to the Byte field.
            .Resume_Time = dg_table.item(2, 1)
        End With
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim obj_check_value As Object = dg_table.item(row_num, col_num)

        Dim str_min_limit As Object = 0
        Dim str_max_limit As Object = 0
        ' Empty input, non-numeric input or input failing CheckMinus restores the last accepted
        ' value.
        If dg_table.item(row_num, col_num).ToString = "" Then
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        If Not CheckMinus(obj_check_value) Or Not IsNumeric(obj_check_value) Then
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        'determine the min and max values
        Select Case row_num
            Case 0
                ' Minimum fill is bounded by 150 and 2000 in stored units, compared in view units.
                ' If the accepted value is below fill detection, fill detection is lowered to
                ' match, e.g. entering 300 while fill detection is 500 sets both to 300.
                str_max_limit = String.Format("{0:0}", WeightToViewNoFormat(2000.0F))
                str_min_limit = String.Format("{0:0}", WeightToViewNoFormat(150.0F))
                If CheckMinMaxValue(obj_check_value, str_min_limit, str_max_limit) Then
                    If Val(dg_table.item(row_num, col_num)) < Val(dg_table.item(row_num + 1, col_num)) Then
                        dg_table.item(row_num + 1, col_num) = dg_table.item(row_num, col_num)
                        help_array(row_num, col_num) = dg_table.item(row_num, col_num)
                        help_array(row_num + 1, col_num) = dg_table.item(row_num + 1, col_num)
                    Else
                        dg_table.item(row_num, col_num) = obj_check_value
                        help_array(row_num, col_num) = dg_table.item(row_num, col_num)
                    End If
                Else
                    ShowMinMaxMsg(Language.Item("PP_Message5"), str_min_limit, str_max_limit)
                    dg_table.item(row_num, col_num) = help_array(row_num, col_num)
                End If
                Exit Sub 'Exit sub the value is set
            Case 1
                ' Fill detection may range from zero up to the current minimum fill.
                str_max_limit = dg_table.item(row_num - 1, col_num) 'the minimum fill is the upper limit of the fill detection
                str_min_limit = String.Format("{0:0}", WeightToViewNoFormat(0.0F))
            Case 2
                str_min_limit = 0
                str_max_limit = 60
        End Select
        ' Resume time is limited to 0 to 60. Accepted values are copied into help_array; a
        ' rejected value shows the allowed range and the cell reverts.
        If CheckMinMaxValue(obj_check_value, str_min_limit, str_max_limit) Then
            dg_table.item(row_num, col_num) = obj_check_value
            help_array(row_num, col_num) = dg_table.item(row_num, col_num)
        Else
            ShowMinMaxMsg(Language.Item("PP_Message5"), str_min_limit, str_max_limit)
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
#End Region

#Region "Fields & Properties"
    Private m_structSiloSetting As FeedBinSetting_Struct

#End Region
End Class
