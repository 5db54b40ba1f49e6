' Holds one ammonia calibration record (a factor plus a PPM minimum and maximum) and moves it
' between the conversion buffer and the record in CopyData. It shows the record as a read-only
' three-row table of localized labels beside their values. The display order differs from the
' buffer order, so each stage keeps its own fixed indices.
Imports DalnoMex

Public Class AmmoniaFactor
    Inherits cPlatinumProTable
    Private m_structAmmoniaRead As structAmmoniaRead

    Public Sub New()
        MyBase.New()

        _ShowColumnsHeader = False
        m_intTableCommandID = 227

        m_boolReadTableSizeFromController = True

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim element_num As Integer = 1

        ' Buffer order is Factoer, Min_PPM, Max_PPM, with element_num shared across the three
        ' calls. Reordering these lines changes which buffer element each field maps to.
        Utilities.ElementConverterA(conv_buf, m_structAmmoniaRead.Factoer, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structAmmoniaRead.Min_PPM, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structAmmoniaRead.Max_PPM, data_direction, element_num)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The whole grid and both columns are locked, so this table only displays the record and
        ' has no edit path back into the structure.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnFormat(1) = "{0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        dg_table.AddData(Language("PP_Amonia_Calib0"), 0, 0)
        dg_table.AddData(Language("PP_Amonia_Calib1"), 1, 0)
        dg_table.AddData(Language("PP_Amonia_Calib2"), 2, 0)

        ' Rows 0 to 2 hold minimum, maximum and factor, unlike the buffer order. The labels Calib0
        ' to Calib2 above must stay on the same rows as these values.
        dg_table.AddData(m_structAmmoniaRead.Min_PPM, 0, 1)
        dg_table.AddData(m_structAmmoniaRead.Max_PPM, 1, 1)
        dg_table.AddData(m_structAmmoniaRead.Factoer, 2, 1)

        ' Called only after all six cells are filled, so it sees the complete table.
        UpdateHelpArray(dg_table)

    End Sub

    Private Structure structAmmoniaRead
        Dim Factoer As Single
        Dim Min_PPM As Integer
        Dim Max_PPM As Integer
    End Structure

End Class
