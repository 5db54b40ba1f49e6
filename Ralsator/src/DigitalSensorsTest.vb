Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Class for Digital Sensors (comamnd 123)
''' </summary>
''' <remarks>Testing screen - not described in the interface document</remarks>
Public Class DigitalSensorsTest
    Inherits cTable


    ''' <summary>
    ''' Array Size
    ''' </summary>
    ''' <remarks></remarks>
    Const ARRAY_SIZE As Short = 8
    ''' <summary>
    ''' Array which holds the data (0/1) for each digital input
    ''' </summary>
    ''' <remarks>In this class an array (due to the realtime chart). 
    ''' Other classes may hold a specific bit (or two), externally.</remarks>
    Private digital(ARRAY_SIZE - 1) As Byte

    ''' <summary>
    ''' C'tor
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Command 123, refreshed repeatedly for the live readout.
        m_intTableCommandID = 123
        _ShowColumnsHeader = True
        m_boolRefreshTable = True
    End Sub

    ''' <summary>
    ''' Copy data between data structure and communication buffer and vice versa according to the table version
    ''' </summary>
    ''' <param name="data_direction">Data direction (read/Write)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is copied; other versions keep the previous readings.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Copy data between data structure and communication buffer and vice versa according to table version 1
    ''' </summary>
    ''' <param name="data_direction">Data direction - for read/write functons, which are not used at the moment</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer

        For i = 0 To ARRAY_SIZE - 1
            ' Buffer positions 1 to 8 hold one element per input, unlike the step of 2 used for
            ' the Short analog readings.
            Utilities.ElementConverter(conv_buf, digital(i), data_direction, i + 1)
        Next


    End Sub
    ''' <summary>
    ''' Prepares the DataGrod GUI-object for the data to be displayed
    ''' by setting the row/column attributes
    ''' </summary>
    ''' <param name="dg_display">GridData object</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Other versions fall through and return False.
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function
    ''' <summary>
    ''' Set the attributes of the table
    ''' </summary>
    ''' <param name="dg_display">The grid data display obj</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        'Edit logo header - according to given table
        For i As Integer = 0 To m_intTableTotalColumns - 1
            ' Headers are the 1-based input numbers; the Integer converts implicitly to the String
            ' header.
            dg_display.TheDataGrid.Columns(i).HeaderText = i + 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        'Set table default properties 
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function
    ''' <summary>
    ''' Set the number of Columns and rows in  according to table version 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' A single row with one column per input, the transpose of the analog grid. Rows and
        ' columns are set only for version 1.
        If Table_Version = 1 Then
            m_intTableTotalRows = 1
            m_intTableTotalColumns = ARRAY_SIZE
        End If
    End Sub

    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) according to version
    ''' </summary>
    ''' <param name="dg_table">Returns a grid data table object</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) according to table version
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalColumns - 1
            ' Reads digital(i) for every column, which relies on the column count equalling
            ' ARRAY_SIZE.
            dg_table.AddData(digital(i), 0, i)
        Next

    End Sub

    ''' <summary>
    ''' Copies data from grid_data_object to tables_structure 
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <param name="dg_display">grid data object</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    ''' <summary>
    ''' Validate the value inserterd in the row according to rules in data base
    ''' </summary>
    ''' <param name="row_num">value of changed row </param>
    ''' <param name="col_num">value of changed colume </param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


    ''' <summary>
    ''' Prapares chart display support
    ''' </summary>
    ''' <param name="dg_table">Grid data object </param>
    ''' <param name="file_path">Path for creating the charts file</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable
        Dim row As DataRow

        ' Chart columns take the grid column captions, which must be distinct as DataTable names.
        For i As Integer = 0 To dg_table.GetDataTable.Columns.Count - 1
            dt.Columns.Add(dg_table.GetDataTable.Columns(i).Caption)
        Next

        row = dt.NewRow()
        dt.Rows.Add(row)

        For i As Integer = 0 To dg_table.GetDataTable.Columns.Count - 1
            dt.Rows(0)(i) = dg_table(0, i)  'have only 1 row (not 0 and i)
        Next

        m_objChart = New ZalviNo.Chart(form_title, file_path, TableCaption, Forms.HelpForm.PAGES.DIGITAL_SENSOR, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True
        m_objChart.DataTable = dt
        ' Each input is 0 or 1, so the Y axis is fixed to 0..1 in steps of 1.
        m_objChart.AxisYInterval = 1.0
        m_objChart.MinYAxis = 0
        m_objChart.MaxYAxis = 1

        m_objChart.ShowChart()
        m_objChart.StartRealTimeThread(dt.Columns.Count) 'Start real time and pass the num of the columns to remove the chart if needed

        Return True
    End Function
    ''' <summary>
    ''' Refreshes the chart data table
    ''' </summary>
    ''' <param name="dg_table">Grid data object </param>
    ''' <remarks></remarks>
    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)
        Dim dt As New DataTable
        Dim row As DataRow

        ' Rebuilt on every refresh in the same shape as LoadChart.
        For i As Integer = 0 To dg_table.GetDataTable.Columns.Count - 1
            dt.Columns.Add(dg_table.GetDataTable.Columns(i).Caption)
        Next

        row = dt.NewRow()
        dt.Rows.Add(row)

        For i As Integer = 0 To dg_table.GetDataTable.Columns.Count - 1
            dt.Rows(0)(i) = dg_table(0, i)  'have only 1 row (not 0 and i)
        Next

        m_objChart.DataTable = dt
    End Sub
End Class
