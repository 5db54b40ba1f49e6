' Edits a 30-level speed table with one column for each analog output present among outputs 1 to
' 4, and converts the underlying 31 by 4 byte array to and from the shared buffer.
' SetRowsAndColsNum sizes the grid, ConvertDataFromStructureToDataTable fills it, ValueValidation
' checks each edited cell against 0..100, and UpdateStruct writes the grid back. All of these map
' grid row i to array row i + 1 and pack the present outputs into consecutive columns, so they
' must stay in step. InitializeTable must run before PrepareGridForDisplay, which reads
' FirstTunnelLevel from the related object that InitializeTable keeps.
Imports System.Drawing
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex.Utilities
Imports DundasWinChart.UI.WinControl
Imports DundasWinChart.ChartArea


Public Class SpeedFanLevels
    Inherits cPlatinumTable

    Private Const ARRAY_SIZE As Integer = 31

    ''' <summary>
    ''' Rows are levels 0..30 and columns are outputs 1..4, where index j is output j + 1. Row 0 is
    ''' copied to and from the buffer but is never shown in the grid.
    ''' </summary>
    Private speed_level(ARRAY_SIZE - 1, 3) As Byte
    Private dead_cell() As Boolean = New Boolean(3) {}
    Private m_objSysVentilationLevels As Object

    Public Sub New()
        m_intTableCommandID = 68
        _ShowColumnsHeader = True
        enable_send_to = True

        m_boolShowVentPanel = False

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The related object is matched by type name only and kept as Object, so FirstTunnelLevel
        ' is resolved late bound. If no object matches, the field stays Nothing and
        ' PrepareGridForDisplay falls into its Catch and returns False.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_VentilationLevels" : m_objSysVentilationLevels = (_RelatedObjects(i))
            End Select
        Next i

        m_structVentPanelProperties.TunnelHelperString = Language("PP_TunnelLevel")


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If

    End Sub

#Region " SpeedFanLevels CopyData "


    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        Dim int_position As Integer = 1

        Try
            ' All 31 rows and 4 outputs are converted row by row, 124 bytes in all, whether or not
            ' an output is present, so the buffer layout does not depend on configuration.
            For i As Integer = 0 To 30
                For j As Integer = 0 To 3
                    ElementConverterA(conv_buf, speed_level(i, j), data_direction, int_position)
                Next j
            Next i
        Catch ex As Exception
            Throw
        End Try

    End Sub


#End Region ' SpeedFanLevels CopyData 

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim analog_number As Integer = 0

        Try
            ' The grid stays hidden until all formatting is done; an exception leaves it hidden
            ' and the method returns False.
            dg_display.TheDataGrid.Visible = False


            For i As Integer = 0 To 3
                If AnalogExist(i + 1) = True Then analog_number = analog_number + 1
            Next i

            ' When all four outputs are present, the table is refused with a message and no
            ' formatting takes place.
            If analog_number = 4 Then
                MessageBox.Show(Language("COMMON_Massage_Speed_Fan"))
                Return False
            End If

            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Level")

            ' Present outputs get consecutive columns starting at 1; with outputs 2 and 4 present,
            ' column 1 is headed -2- and column 2 is headed -4-.
            Dim current_column As Integer = 1
            For i As Integer = 0 To 3
                If AnalogExist(i + 1) = True Then
                    dg_display.TheDataGrid.Columns(current_column).HeaderText = "-" + (i + 1).ToString + "-"
                    current_column = current_column + 1
                End If
            Next i
            For i As Integer = 0 To (m_intTableTotalColumns - 1)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(i) = "{0:0}"
            Next i

            If m_objSysVentilationLevels.FirstTunnelLevel > 0 Then

                m_structVentPanelProperties.ShowTunnelHelper = True
                m_boolShowVentPanel = True

                ' Rows from index FirstTunnelLevel - 1 onward are highlighted. With
                ' FirstTunnelLevel 5, grid rows 4..29 (levels 5..30) get the salmon header; a
                ' value of 0 or less highlights nothing.
                For i As Integer = 0 To (m_intTableTotalRows - 1)
                    If i >= (m_objSysVentilationLevels.FirstTunnelLevel - 1) Then
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
                    End If
                Next i

            End If


            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Visible = True
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Grays every displayed row of the given grid column and makes that column read-only.
    ''' </summary>
    Private Sub DisableColumn(ByVal num As Integer, ByRef dg_display As DalnoMex.datagridDisplay)

        For i As Integer = 0 To (m_intTableTotalRows - 1)

            dg_display.TheDataGrid(num, i).Style.BackColor = Color.LightGray
        Next i

        dg_display.TheDataGrid.Columns(num).ReadOnly = True

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 5 Then
            SetRowsAndColsNumVer5()
        End If

    End Sub

#Region " SpeedFanLevels SetRowsNum "

    'Set the number rows and columns according to the configuration
    Private Sub SetRowsAndColsNumVer5()
        ' One column holds the level number, plus one column for each present output; outputs 1
        ' and 3 give 3 columns.
        Dim number_of_columns As Integer = 1

        For i As Integer = 0 To 3
            If AnalogExist(i + 1) = True Then number_of_columns = number_of_columns + 1
        Next i

        m_intTableTotalColumns = number_of_columns

        ' Only 30 of the 31 array rows are shown, as levels 1..30.
        m_intTableTotalRows = 30

    End Sub


#End Region  'SpeedFanLevels SetRowsNum 


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If

    End Sub

#Region " SpeedFanLevels UpdateDataGrid "


    'level 0 is used for the CLICK Head Meter (24 column)
    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)
        Try

            For i As Integer = 0 To (m_intTableTotalRows - 1)
                dg_table(i, 0, -1) = i + 1  'Write the level 1..30
                Dim column_num As Integer = 1
                For j As Integer = 0 To 3
                    If AnalogExist(j + 1) = True Then
                        ' Array column j, which is output j + 1, goes into the next free grid
                        ' column; with outputs 2 and 4 present, grid row 0 column 2 shows
                        ' speed_level(1, 3).
                        dg_table(i, column_num, -1) = speed_level(i + 1, j)
                        column_num = column_num + 1
                    End If
                Next j
            Next i

            ' Snapshots the grid so ValueValidation can restore a cell's last accepted value.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region  'SpeedFanLevels UpdateDataGrid 

    Private Function AnalogExist(ByVal num As Integer) As Boolean

        ' Output numbers are 1-based. This is a linear search over the configured outputs,
        ' returning False when that array is empty.
        For i As Integer = 0 To (m_arrayAnalogOutputs.Length - 1)
            If m_arrayAnalogOutputs(i) = num Then
                Return True
            End If
        Next i

        Return False
    End Function


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      ByRef dg_display As DalnoMex.datagridDisplay, _
                                      Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If

    End Sub

#Region " SpeedFanLevels UpdateStruct "


    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Try
            ' Reverses UpdateDataGridVer5: the same column packing writes each cell back to array
            ' row i + 1, leaving row 0 and absent outputs untouched. dg_display and AbortTransmit
            ' are not used.
            For i As Integer = 0 To (m_intTableTotalRows - 1)
                Dim column_num As Integer = 1
                    For j As Integer = 0 To 3
                        If AnalogExist(j + 1) = True Then
                            ' The grid value is converted to Byte on assignment; values accepted
                            ' by ValueValidation lie in 0..100, which fits.
                            speed_level(i + 1, j) = dg_table(i, column_num, -1)
                            column_num = column_num + 1
                        End If
                    Next

            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region  'SpeedFanLevels UpdateStruct 


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub

#Region " SpeedFanLevels ValueValidation "


    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        'Result Validation

        Dim min As Object = 0
        Dim max As Object = 100

        Dim value As Object = dg_table(row_num, col_num, -1)
        ' help_array holds each cell's last accepted value. Empty input, non-numeric input or
        ' input rejected by CheckMinus is reverted without a message. A value in 0..100 is
        ' accepted and becomes the new fallback. Anything else, such as 150, shows the range
        ' message and reverts.
        If value.ToString = "" Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
        ElseIf (CheckMinus(value) = False) Or Not IsNumeric(value) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
        ElseIf CheckMinMaxValue(value, min, max) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
        Else
            ShowMinMaxMsg(Language("PB_Message5"), min, max)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
        End If
    End Sub

#End Region 'SpeedFanLevels ValueValidation 

End Class
