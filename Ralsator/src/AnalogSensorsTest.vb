Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' The class handles the analog sensors table (commad 122)
''' </summary>
''' <remarks>Testing screen - not described in the interface document</remarks>
Public Class AnalogSensorsTest
    Inherits cPlatinumTable
    ''' <summary>
    ''' Number of analog input
    ''' </summary>
    ''' <remarks></remarks>
    Private ARRAY_SIZE As Short = 11

    ''' <summary>
    ''' Array holding the analog readings
    ''' </summary>
    ''' <remarks></remarks>
    Private analog(ARRAY_SIZE - 1) As Short


    ''' <summary>
    ''' C'tor
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Command 122, refreshed repeatedly for the live readout.
        m_intTableCommandID = 122
        _ShowColumnsHeader = True
        m_boolRefreshTable = True

    End Sub

    ''' <summary>
    ''' init class parameters according to given parameters from command class  
    ''' </summary>
    ''' <param name="TablePreferncesSet">A type that holds the table parameters</param>
    ''' <param name="RelatedObjects">A list of relevant tables that is used by this table 
    ''' Relevant only if it requires addaptation</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Add new analog input sensors 
        'Version 3.01 and up supports up to 22 analog input cards
        If m_boolPlatinumVersion301AndUp = True Then
            ' ARRAY_SIZE is a field rather than a Const so it can grow from 11 to 22. Each call
            ' adds 11, so this assumes one initialization per instance. ReDim without Preserve
            ' clears any readings.
            ARRAY_SIZE += 11
            ReDim analog(ARRAY_SIZE - 1)
        End If

    End Sub


    ''' <summary>
    ''' Copies class data from communication buffer into the tables structure
    ''' </summary>
    ''' <param name="data_direction">The data direction (Read/Write)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions 1 and 2 share one layout. Other versions copy nothing and keep the previous
        ' readings.
        If Table_Version = 1 Or Table_Version = 2 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Copies class data from communication buffer into the tables structure
    ''' </summary>
    ''' <param name="data_direction">Data direction - for read/write functons, which are not used at the moment</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim index As Integer = 0
        Dim e As Exception
        Try
            ' The buffer is 1-based with two bytes per Short reading. A data size of 22 gives i =
            ' 1, 3, …, 21, which is 11 readings. A size beyond two bytes per array slot overruns
            ' analog; the exception is caught and logged, and the readings copied before it are
            ' kept.
            For i = 1 To m_intTotalTableDataSize Step 2
                Utilities.ElementConverter(conv_buf, analog(index), data_direction, i)
                index += 1
            Next
        Catch e
            Utilities.WriteErrorToFile("2.23-Test-AnalogSensorsTest", "CopyDataVer3", Me.m_intControllerID, Me.m_intTableCommandID, e.ToString)
        End Try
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
        If Table_Version = 1 Or Table_Version = 2 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function


    ''' <summary>
    ''' Set perameters of table version 1 for display
    ''' </summary>
    ''' <param name="dg_display">The grid data obj</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(COL_0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(COL_1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(COL_0).HeaderText = Language("PP_Analog_Input")
        dg_display.TheDataGrid.Columns(COL_1).HeaderText = Language("PP_Anlog_Value")
        'Set table default properties
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function
    ''' <summary>
    ''' Set the number of Columns and rows in table dynamically according to table version 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()

        ' The default is 11 rows. With two cards the row count follows ARRAY_SIZE, which is 22
        ' only after the 3.01 growth in InitializeTable; below 3.01 it stays 11 even with two
        ' cards.
        m_intTableTotalRows = 11
        m_intTableTotalColumns = 2

        If _NofAnalogInputCards = 2 Then
            m_intTableTotalRows = ARRAY_SIZE
        End If

    End Sub

    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) according to the version 
    ''' </summary>
    ''' <param name="dg_table">Returns a grid data table object</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Or Table_Version = 2 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) according to table version 1
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Shown input numbers are 1-based, so row 0 reads 1.
            dg_table.AddData((i + 1), i, COL_0) 'row index start from 0 (not 1) for cunfusing the anolog range (0-22)
            dg_table.AddData(analog(i), i, COL_1)
        Next

    End Sub

    ''' <summary>
    ''' Copies data from grid_data_object to tables_structure 
    ''' </summary>
    ''' <param name="dg_table">grid data object</param>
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

        ' Transposes the grid: each row becomes a chart column named by its input number, and a
        ' single data row holds the values. DataTable column names must be distinct, which the
        ' numbers 1 to n are.
        For i As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            dt.Columns.Add(dg_table(i, COL_0).ToString)
        Next

        row = dt.NewRow()
        dt.Rows.Add(row)

        For i As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1

            dt.Rows(0)(i) = dg_table(i, COL_1)

        Next

        m_objChart = New ZalviNo.Chart(form_title, file_path, TableCaption, Forms.HelpForm.PAGES.ANALOG_SENSOR, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True
        m_objChart.DataTable = dt
        ' Y grid lines fall every 100 units of the raw reading.
        m_objChart.AxisYInterval = 100.0
        m_objChart.ShowChart()
        ' Receives the column count, which is 11 or 22.
        m_objChart.StartRealTimeThread(dt.Columns.Count) 'Start real time and pass the num of the columns to remove the chart if needed

        Return True
    End Function
    ''' <summary>
    ''' Refreshes the chart data table
    ''' </summary>
    ''' <param name="dg_table">Grid data object </param>
    ''' <remarks></remarks>
    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)
        ' Rebuilds the whole table on each refresh with the same shape as LoadChart, so the column
        ' count must not change while the chart runs.
        Dim dt As New DataTable
        Dim row As DataRow
        For i As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            dt.Columns.Add(dg_table(i, COL_0).ToString)
        Next

        row = dt.NewRow()
        dt.Rows.Add(row)

        For i As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            dt.Rows(0)(i) = dg_table(i, COL_1)

        Next

        m_objChart.DataTable = dt

    End Sub
End Class
