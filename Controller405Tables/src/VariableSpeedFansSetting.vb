' Holds the settings for four variable-speed fans, exchanged under command ID 160. Each record has
' a difference and a band stored as Single plus a minimum and maximum speed stored as Byte.
' CopyData serializes the four records. The grid shows them as rows 1..4, with difference and band
' passed through DiffToView, and UpdateStruct writes edits back through DiffToTransmit.
' ValueValidation reverts bad edits to the help_array snapshot. It also makes the minimum and
' maximum speed columns bound each other.
Imports System.Windows.Forms

Public Class VariableSpeedFansSetting
    Inherits SolnoLio.cPlatinumTable

#Region "Structures"

    Structure VariableSpeedFansSetting_Struct
        Dim Diff As Single
        Dim Band As Single
        Dim Min_Speed As Byte
        Dim Max_Speed As Byte
    End Structure

#End Region


#Region "Variables"
    ''' <summary>
    ''' Four fans, matching the four rows set in SetRowsAndColsNum; the record array is sized from
    ''' this value.
    ''' </summary>
    Dim VAR_SPEED_FAN As Short = 4

    Dim m_objVarSpeedFan(VAR_SPEED_FAN - 1) As VariableSpeedFansSetting_Struct


#End Region

#Region "Functions"

#Region "Public"

#Region "Initializations"

    Public Sub New()

        '28 byte package command ID
        Me.m_intTableCommandID = 160
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True

        '----------------------

        Me.m_intRecordSize = Len(m_objVarSpeedFan(0))
    End Sub

#End Region

#Region "Read / Write"

    ''' <summary>
    ''' convert record's bytes to fields.
    ''' </summary>
    ''' <param name="data_direction">byte array -> fields OR fields -> byte array.</param>

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i = 0
        ' element_size is 1 for all four fields, including the two Single fields.
        Dim element_size = 1

        ' The field order here fixes the byte layout of each record in conv_buf.
        For i = 0 To VAR_SPEED_FAN - 1
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objVarSpeedFan(i).Diff, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objVarSpeedFan(i).Band, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objVarSpeedFan(i).Min_Speed, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objVarSpeedFan(i).Max_Speed, data_direction, element_size)

        Next

    End Sub


#End Region

#Region "Display"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Me.Language("V_Speed_Fan_Col0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("V_Speed_Fan_Col1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Me.Language("V_Speed_Fan_Col2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Me.Language("V_Speed_Fan_Col3")
        dg_display.TheDataGrid.Columns(4).HeaderText = Me.Language("V_Speed_Fan_Col4")

        ' Column 0 only shows the row number and is never read back by UpdateStruct, so it is
        ' locked.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(0) = "{0:0}"

        ' Difference and band are shown with one decimal; the speed columns are whole numbers.
        dg_display.ColumnFormat(1) = "{0:0.0}"

        dg_display.ColumnFormat(2) = "{0:0.0}"

        dg_display.ColumnFormat(3) = "{0:0}"

        dg_display.ColumnFormat(4) = "{0:0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 4
        m_intTableTotalColumns = 5
    End Sub

#End Region

#Region "Send/Receive"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer = 0


        For i = 0 To Me.m_intTableTotalRows - 1

            'row number
            dg_table.AddData(i + 1, i, 0)

            'diff
            dg_table.AddData(Me.DiffToView(m_objVarSpeedFan(i).Diff), i, 1)

            'band
            dg_table.AddData(Me.DiffToView(m_objVarSpeedFan(i).Band), i, 2)

            'Speed_Min_M
            dg_table.AddData(m_objVarSpeedFan(i).Min_Speed, i, 3)

            'Speed_Max_M
            dg_table.AddData(m_objVarSpeedFan(i).Max_Speed, i, 4)

        Next

        ' Snapshots loaded values as restore points for ValueValidation.
        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer = 0

        For i = 0 To Me.m_intTableTotalRows - 1


            ' Display passes stored values through DiffToView; edits come back through
            ' DiffToTransmit before storing.
            m_objVarSpeedFan(i).Diff = DiffToTransmit(CSng(dg_table(i, 1, -1)))
            m_objVarSpeedFan(i).Band = DiffToTransmit(CSng(dg_table(i, 2, -1)))
            ' CShort results land in Byte fields; ValueValidation's 0..100 speed range keeps them
            ' within Byte.
            m_objVarSpeedFan(i).Min_Speed = CShort(dg_table(i, 3, -1))
            m_objVarSpeedFan(i).Max_Speed = CShort(dg_table(i, 4, -1))

        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim lower_limit As Object = 0
        Dim upper_limit As Object = 0
        Dim val = dg_table(row_num, col_num, -1)

        ' An empty cell silently reverts to the last accepted value.
        If val.ToString() = "" Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If


        If Not DalnoMex.Utilities.CheckMinus(val) Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        ' Adding IsNumeric makes non-numeric text revert before any range check runs.
        If Not DalnoMex.Utilities.CheckMinus(val) Or Not IsNumeric(val) Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If


        ' Column 0 matches no case and would be checked against 0..0, but it is read-only.
        Select Case col_num
            Case 1
                ' The limits are ±20 in stored units, converted to display units so they compare
                ' against the shown value.
                lower_limit = Me.DiffToView(-20.0)
                upper_limit = Me.DiffToView(+20.0)
            Case 2
                lower_limit = Me.DiffToView(0.0)
                upper_limit = Me.DiffToView(+20.0)
            Case 3
                lower_limit = 0
                ' The minimum speed is capped by the current maximum in the same row; with a
                ' maximum of 80, the minimum may be 0..80.
                upper_limit = dg_table(row_num, col_num + 1)
            Case 4
                ' The maximum speed must be at least the current minimum; with a minimum of 30,
                ' the maximum may be 30..100. Together these keep the minimum at or below the
                ' maximum.
                lower_limit = dg_table(row_num, col_num - 1)
                upper_limit = 100
        End Select

        If Not DalnoMex.Utilities.CheckMinMaxValue(val, lower_limit, upper_limit) Then
            ' Out-of-range input shows the allowed bounds before the cell is reverted.
            DalnoMex.Utilities.ShowMinMaxMsg(Language("PB_Message5"), lower_limit, upper_limit)
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        ' Only values that pass every check become the new restore point.
        Me.help_array(row_num, col_num) = val

    End Sub

#End Region

#End Region

#End Region

End Class
