' Edits one humidity target record of three values as a two-column, three-row grid, and exchanges
' that record with the shared conversion buffer. CopyData moves the values between conv_buf and
' m_structTargetHum. ConvertDataFromStructureToDataTable fills the grid's value column from the
' structure. ValueValidation checks each edited cell, and UpdateStruct copies the grid back into
' the structure. Every step runs only when Table_Version is 1, and help_array keeps the last
' accepted value of each cell as the fallback for a rejected edit.
Imports DalnoMex.Utilities
Imports DalnoMex.Language
Imports System
Imports Microsoft.VisualBasic
Imports System.Timers
Imports System.Windows.Forms
Imports System.ComponentModel
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Drawing2D

#Region "ControlTargetHumidity"
Public Class ControlTargetHumidity
    Inherits cSmartTable

    ''' <summary>
    ''' Field order and types match the order in which CopyDataVer1 passes them to ElementConverter:
    ''' a Byte, a Byte, then a 16-bit Short.
    ''' </summary>
    Public Structure TargetHum_Struct
        Dim Target As Byte
        Dim Delay As Byte
        Dim Duration As Short
    End Structure

    '"Target humidity";"Delay";"Duration"

#Region "Members"
    Private m_structTargetHum As TargetHum_Struct
    Private m_dgt As datagridTable
#End Region
#Region "Methods"
    Public Sub New()
        m_intTableCommandID = 22
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The three calls share one index variable, starting at 1, and follow the structure's field
    ''' order, so reordering them changes the layout both directions of transfer rely on.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim m_intIndex As Integer = 1

        ElementConverter(conv_buf, m_structTargetHum.Target, data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetHum.Delay, data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetHum.Duration, data_direction, m_intIndex, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Column 0 holds the translated row labels and is made read-only, so only column 1, the value
    ''' column filled by UpdateDataGridVer1, can be edited.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.Item(0, 0) = Language("SM_Target_Hum0").ToString
        dg_display.Item(1, 0) = Language("SM_Target_Hum1").ToString
        dg_display.Item(2, 0) = Language("SM_Target_Hum2").ToString

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Row r of column 1 gets the r-th field, and UpdateHelpArray runs last so the fallback values
    ''' used by validation match what was just loaded.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.AddData(m_structTargetHum.Target, 0, 1)
        dg_table.AddData(m_structTargetHum.Delay, 1, 1)
        dg_table.AddData(m_structTargetHum.Duration, 2, 1)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Grid cells go straight into the Byte and Short fields, relying on ValueValidationVer1 having
    ''' kept each cell numeric and within its row's range.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        m_structTargetHum.Target = dg_table(0, 1)
        m_structTargetHum.Delay = dg_table(1, 1)
        m_structTargetHum.Duration = dg_table(2, 1)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim minvalue As Object = 0
        Dim maxvalue As Object = 0

        Dim value = dg_table(row_num, col_num)
        ' A cell that fails either check is put back to its last accepted value, and no range
        ' message is shown.
        If Not CheckMinus(value) Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Limits are per row: target 0 to 100, delay 0 to 255, duration 1 to 99.
        Select Case row_num
            Case 0
                maxvalue = 100
                minvalue = 0
            Case 1
                maxvalue = 255
                minvalue = 0

            Case 2
                maxvalue = 99
                minvalue = 1
        End Select

        ' Example: typing 0 into the duration row fails the 1 to 99 check, shows the message with
        ' 1 and 99, and restores the old value; an accepted value becomes the new fallback in
        ' help_array.
        If Not CheckMinMaxValue(value, minvalue, maxvalue) Then
            ShowMinMaxMsg(Language("Smart_Msg0"), minvalue, maxvalue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = value
        End If
    End Sub

    ''' <summary>
    ''' This table uses no chart, so the method reports success without reading the file.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
#End Region
End Class
#End Region
