''' <summary>
''' Hot key: egg counters, a row per egg counter of the house's EggCounter input group with its
''' count. Chosen, as no file of the repository fixes them: command 166 and a record of one UInt32
''' count per egg counter (as HistoryEggCounter's record holds them).
''' </summary>
Public Class HK_EggCounter
    Inherits cPlatinumProTable

    Private m_arrayEggCounter() As UInt32

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 166
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ReDim m_arrayEggCounter(m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input) - 1)
        struct_size = 4 * m_arrayEggCounter.Length
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim idx As Integer = 1
        For i As Integer = 0 To m_arrayEggCounter.Length - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_arrayEggCounter(i), data_direction, idx)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Device")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Sys_WaterAndFeed_Struct.Quantity")
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_arrayEggCounter.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To m_arrayEggCounter.Length - 1
            dg_table(i, 0) = Language("HK_EggCounter") & " " & (i + 1)
            dg_table(i, 1) = m_arrayEggCounter(i).ToString
        Next
    End Sub
End Class
