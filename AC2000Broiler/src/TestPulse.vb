''' <summary>
''' Table of command 60 holding one Short value read per growth day. ReadData ignores the caller's
''' offset, computes one from m_intGrowthDay, and asks the base class for two bytes into a fresh
''' conv_buf. For Table_Version 1 or higher, CopyData converts conv_buf into Pulse, the grid shows
''' it in one read-only column, and LoadChart charts a snapshot of the grid table.
''' </summary>
Public Class TestPulse

    Inherits SolnoLio.cAC2000Table

    Private Pulse As Short

    Public Sub New()
        m_boolRefreshTable = True
        m_intTableCommandID = 60

    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UInt16) As Boolean

        ' Replaces conv_buf with a new three-element array before each read, discarding its
        ' previous contents.
        ReDim conv_buf(2)

        ' Two bytes per growth day, starting at 0: day 1 reads at offset 0 and day 5 at offset 8.
        offset = (m_intGrowthDay - 1) * 2


        ' Returns the base read's result unchanged.
        If MyBase.ReadData(conv_buf, Primary, CByte(m_intTableCommandID), 2, offset, Table_Version) = True Then
            Return True
        Else
            Return False

        End If


    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version >= 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim len As Integer = 1

        Try
            ' Any exception from the conversion is discarded and the method returns normally.
            DalnoMex.Utilities.ElementConverter(conv_buf, Pulse, data_direction, len, IsBigEndian)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Versions below 1 fall through and return False.
        If Table_Version >= 1 Then Return DisplayDataGridVer1(dg_display)
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean


        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("Pulse_Test_Col_Header"))
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 1
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version >= 1 Then UpdateDataGridVer1(dg_table)


    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        dg_table(0, 0, -1) = Pulse

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim my_table As New DataTable

        my_table = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(my_table, form_title, file_path, TableCaption, 40, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function


End Class
