' Shows a single floating-point band value as a one-row grid with a read-only label cell and an
' editable value cell. CopyData moves the value between conv_buf and the field in the requested
' direction. ConvertDataFromStructureToDataTable fills the grid and calls UpdateHelpArray.
' ValueValidation checks each edit against 1..10 and puts back the help_array value when it fails.
' UpdateStruct reads the display cell back into the field.
Option Strict Off

Imports Velvono.Commands
Imports Velvono.Sections.HE_EN
Imports DalnoMex

Public Class Sys_STDFoggers
    Inherits cPlatinumProTable

    'new optimization variables
    Public m_floatBand As Single
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 158
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim current_version As Integer = 1
        ' There is no Table_Version dispatch here, so the one field is always converted with
        ' version 1.
        ElementConverterA(conv_buf, m_floatBand, data_direction, current_version)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' The "{0:0}" format shows the band with no decimals, so a stored 2.6 is shown as 3 even
        ' though the field is a Single.
        dg_display.ColumnFormat(1) = "{0:0}"

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_STDFoggers_struct.m_floatBand")
        dg_table(0, 1) = m_floatBand

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The value is read from dg_display rather than dg_table.
        m_floatBand = CSng(dg_display(0, 1))

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Declare a variables for input validation
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table(row_num, col_num)

        'check validity
        If CheckMinus(value) = False Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        ' Row 0 is the only row; any other row would keep min and max at 0.
        Select Case row_num
            Case 0
                min = 1
                max = 10
        End Select

        If Not CheckMinMaxValue(value, min, max) Then
            ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        ' An accepted value becomes what the next rejected edit falls back to.
        help_array(row_num, col_num) = value

    End Sub

End Class
